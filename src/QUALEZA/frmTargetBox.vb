''' <summary>
''' Dialog that collects where an HTML report is saved. OK and Cancel set DialogResult, which closes
''' a form shown with ShowDialog and tells the caller which button was pressed. Browse opens a save
''' dialog starting from the typed path and writes the chosen path back.
''' </summary>
Public Class frmTargetBox

    Private Sub Ok_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ok_btn.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Cancel_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_btn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btn_selfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_selfile.Click
        SFD_html.Filter = "HTML File|*.HTM;*.htm;*.html"
        SFD_html.FileName = txt_fname.Text
        ' If the save dialog is cancelled, the typed path stays as it was.
        If SFD_html.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txt_fname.Text = SFD_html.FileName
        End If

    End Sub

    Private Sub frmTargetBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim DefaultFolder As String = Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
        SFD_html.RestoreDirectory = True
        SFD_html.InitialDirectory = DefaultFolder
        FDLG_html.SelectedPath = DefaultFolder
        FDLG_html.ShowNewFolderButton = True
        ' The suffix is minutes since midnight, with a fraction and the culture's decimal
        ' separator: at 10:30:15 the name becomes "report630.25.html".
        txt_fname.Text = DefaultFolder & "\report" & Date.Now.TimeOfDay.TotalMinutes.ToString & ".html"
        Num_depth.Focus()
        Num_depth.Select()
    End Sub
End Class
