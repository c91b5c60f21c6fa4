''' <summary>
''' Edits two per-user display options, Arrows and Labels, kept under a fixed key in
''' HKEY_CURRENT_USER. Loading the form creates the key if missing and fills the check boxes, using
''' True when a value is absent. OK writes both check states back and closes, while Cancel closes
''' without saving.
''' </summary>
Public Class frmOptions

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        With Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ZENDELIX\QualeZa_2009\Options")
            .SetValue("Arrows", Me.chkArrows.Checked)
            .SetValue("Labels", Me.chkLabels.Checked)
            .Close()
        End With
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ZENDELIX\QualeZa_2009\Options")
            Me.chkArrows.Checked = CBool(.GetValue("Arrows", True))
            Me.chkLabels.Checked = CBool(.GetValue("Labels", True))
            .Close()
        End With
    End Sub
End Class
