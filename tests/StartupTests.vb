Imports Xunit

Public Class StartupTests

    ''' <summary>
    ''' Builds the main window the way Startup.Main does and shows it: its Load brings in the master
    ''' module and creates the new system with its element tool buttons.
    ''' </summary>
    <Fact>
    Public Sub MainWindowStartsWithNewQUALEZASystemAndManholeSewerTool()
        Dim MainForm As Form = Networks.MainWindow()
        Try
            Dim Grid As OpenPGrid.OpenPGrid = CType(MainForm.Controls.Find("pgProperties", True)(0), OpenPGrid.OpenPGrid)
            Dim NewSystem As TELRORIA.FSASystem = CType(Grid.selectedItem, TELRORIA.FSASystem)
            Assert.Equal("QUALEZASystem", NewSystem.GetType.Name)
            Assert.Empty(NewSystem.Elements.Values)
            Assert.Equal("QUALEZA 2009 [" & NewSystem.FriendlyName & "]", MainForm.Text)

            ' The element button must stand on the tool bar, laid out beside Select and Pan.
            Dim Tools As ToolBar = CType(MainForm.Controls.Find("tbTools", True)(0), ToolBar)
            Dim ManholeSewerButton As ToolBarButton = Nothing
            For Each Button As ToolBarButton In Tools.Buttons
                Dim Attached As Reflection.PropertyInfo = Button.GetType.GetProperty("AttachedElementType")
                If Attached IsNot Nothing AndAlso CType(Attached.GetValue(Button, Nothing), Type).Name = "ManholeSewer" Then ManholeSewerButton = Button
            Next
            Assert.NotNull(ManholeSewerButton)
            Assert.True(ManholeSewerButton.Rectangle.Width > 0)
        Finally
            MainForm.Dispose()
        End Try
    End Sub

End Class
