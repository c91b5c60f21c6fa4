''' <summary>
''' Confirm-or-cancel dialog where each button only sets DialogResult, which closes a form shown by
''' ShowDialog and reports the choice.
''' </summary>
Public Class frmCommitResults

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click



        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub
End Class
