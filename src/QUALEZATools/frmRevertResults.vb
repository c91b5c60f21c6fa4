''' <summary>
''' Dialog whose OK and Cancel buttons set DialogResult, which, when the form is shown with
''' ShowDialog, closes it and returns that choice to the caller.
''' </summary>
Public Class frmRevertResults

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
