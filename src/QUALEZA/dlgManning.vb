''' <summary>
''' Gui for allowing the user to input and lookup manning's N table values
''' </summary>
Public Class dlgManning
    ''' <summary>
    ''' Set while the list writes numValue, so numValue_ValueChanged does not switch the selection
    ''' back to Custom.
    ''' </summary>
    Private changingList As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


#Region "Public Methods"
    ''' <summary>
    ''' Sets the value on the dialog
    ''' </summary>
    ''' <param name="newValue">Mannings N value to be shown on the dialog</param>
    ''' <remarks></remarks>
    Public Sub import(ByVal newValue As Double)
        Me.numValue.Value = newValue
        ' The list handler skips Custom, so this selection leaves the imported value in place.
        lstDefaultValues.SelectedItem = "Custom"
    End Sub

    ''' <summary>
    ''' Gets the value from the dialog. 
    ''' </summary>
    ''' <returns>Mannings N Value as selcted on the dialog.</returns>
    ''' <remarks></remarks>
    Public Function export() As Double
        ' The value converts directly from Decimal to Double.
        Return CDbl(numValue.Value)
    End Function

#End Region

    Private Sub lstDefaultValues_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDefaultValues.SelectedIndexChanged
        If lstDefaultValues.SelectedItem.ToString <> "Custom" Then
            changingList = True
            ' Entries end in " - n", so the last dash-separated piece is the value; "Brass: Smooth
            ' - 0.010" yields " 0.010".
            Dim selString() As String = lstDefaultValues.SelectedItem.ToString.Split("-")
            If Not selString Is Nothing Then
                numValue.Value = Decimal.Parse(selString(selString.Length - 1), System.Globalization.CultureInfo.InvariantCulture)
            End If
            changingList = False
        End If
    End Sub

    Private Sub numValue_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numValue.ValueChanged
        If changingList = False Then
            lstDefaultValues.SelectedItem = "Custom"
        End If
    End Sub
End Class
