''' <summary>
''' Dialog that lists validation errors under a prompt: import fills the error list, and setPrompt
''' sizes the prompt box to its text and then moves the error panel below it.
''' </summary>
Public Class dlgValidatorResults

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


#Region "Public Methods"
    ''' <summary>
    ''' A Nothing array leaves the list unchanged; otherwise each error is added in array order.
    ''' </summary>
    Public Sub [import](ByRef errorList() As TELRORIA.Validator.ValidationError)
        If errorList Is Nothing = False Then
            For ei As Integer = 0 To errorList.Length - 1
                Me.lstErrors.Items.Add(errorList(ei))
            Next
        End If
    End Sub

    Public Sub setPrompt(ByVal prompt As String)
        Me.txtPrompt.Text = prompt

        Dim numLines As Integer = txtPrompt.Lines.Length

        Dim charWidth As Integer = 6
        Dim charHeight As Integer = 15
        ' At 6 px per character, 200 characters in a 397 px box give 4 lines, 60 px tall.
        Dim numNewLines As Integer = CInt(Math.Ceiling(prompt.Length * charWidth / txtPrompt.Width))

        txtPrompt.Height = numNewLines * charHeight

        ' The old bottom edge is saved before Top moves, so the expanded height can be cut to keep
        ' that edge fixed.
        Dim bottom As Integer = cpnlErrors.Bottom
        cpnlErrors.Top = txtPrompt.Bottom + 5

        cpnlErrors.ExpandedHeight = bottom - cpnlErrors.Top
    End Sub

#End Region
End Class
