Imports Xunit
Imports TELRORIA.Extensions

Public Class ToolsTests

    ''' <summary>
    ''' The host copies every provider's tools into one collection. It sorts them by group, and each
    ''' group keeps the order its provider gave, so the separator stays between the tools it divides.
    ''' </summary>
    <Fact>
    Public Sub ToolCollectionSortsByGroupAndKeepsTheProvidersOrder()
        Dim Tools As New Tool.ToolCollection
        For Each Provided As Tool In New QUALEZATools.QUALEZATools().GetTools(GetType(QUALEZASystem))
            Tools.Add(Provided)
        Next
        Tools.Add(New Tool("Analysis", "", "Another Provider's Tool", False))

        Dim Names As New List(Of String)
        For Each Listed As Tool In Tools
            Names.Add(Listed.Group & "/" & Listed.SubGroup & "/" & Listed.FriendlyName)
        Next
        Assert.Equal(New String() {"Analysis//Another Provider's Tool",
            "Tools//Pan/Zoom to Fit", "Tools//Rearrange Elements into Hierarchical Tree", "Tools//Validate System",
            "Tools//List Validation Errors", "Tools//----------------------------------------",
            "Tools//Reset Selected Sewer Names", "Tools//Draw Sewer Profile", "Tools//Generate QualeZa Report",
            "Tools//Write Model Results to Property Grid...", "Tools//Undo Model Changes to Property grid...",
            "Tools/Find/Downstream Element Number...", "Tools/Find/Element Number...", "Tools/Find/Name..",
            "Tools/Find/Select By Color...", "Tools/Options/Advanced Save/Load Options...",
            "Tools/Options/Advanced Model Options...", "Tools/Options/Defaults Wizard..."}, Names.ToArray)
    End Sub

    ''' <summary>
    ''' The main window builds its Tools menu from the tool module in the program's folder. Opening it
    ''' shows the separator, and Pan/Zoom to Fit scales the drawn network to the frame without
    ''' replacing the system.
    ''' </summary>
    <Fact>
    Public Sub ToolsMenuShowsSeparatorAndPanZoomToFitFitsTheNetwork()
        Dim MainForm As Form = Networks.MainWindow()
        Try
            Dim Sys As QUALEZASystem = Networks.CurrentSystem(MainForm)
            Sys.is_loading = True
            Networks.AddSewer(Sys, New PointF(100, 100), New PointF(300, 100))
            Networks.AddSewer(Sys, New PointF(300, 100), New PointF(500, 1100))

            Dim ToolsMenu As MenuItem = MainForm.Menu.MenuItems.Cast(Of MenuItem).First(Function(Item) Item.Text = "Tools")
            ToolsMenu.GetType.GetMethod("OnPopup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ToolsMenu, New Object() {EventArgs.Empty})
            Dim Texts As List(Of String) = ToolsMenu.MenuItems.Cast(Of MenuItem).Select(Function(Item) Item.Text).ToList
            Assert.Equal("-", Texts(Texts.IndexOf("List Validation Errors") + 1))
            Assert.Equal("Reset Selected Sewer Names", Texts(Texts.IndexOf("List Validation Errors") + 2))

            ToolsMenu.MenuItems.Cast(Of MenuItem).First(Function(Item) Item.Text = "Pan/Zoom to Fit").PerformClick()
            Assert.Same(Sys, Networks.CurrentSystem(MainForm))
            Dim Bounds As RectangleF = Sys.GetBounds(False)
            Assert.Equal(Screen.PrimaryScreen.WorkingArea.Height * 0.75, Math.Max(Bounds.Width, Bounds.Height) * Sys.ScaleMultiplier, 1)
        Finally
            MainForm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The Defaults Wizard saves a system's settings to the file chosen in its file dialog, and loading
    ''' that file into another system sets them there and keeps its network.
    ''' </summary>
    <Fact>
    Public Sub DefaultsWizardSavesSettingsAndLoadsThemIntoAnotherSystem()
        Dim Path As String = IO.Path.Combine(IO.Path.GetTempPath, "wizard.fsd")
        IO.File.Delete(Path)
        Dim Source As QUALEZASystem = Networks.NewSystem()
        Source.Cu = "0.35"
        Source.Dmin = "24"
        Dim Target As QUALEZASystem = Networks.NewSystem()
        Dim Outfall As QUALEZASystem.ManholeSewer = Networks.AddOutfall(Target)
        ' The file dialog ticks this timer in its modal loop: the path goes in its file name box.
        Using Clock As New Timer With {.Interval = 100}
            AddHandler Clock.Tick, Sub()
                                       For Each Dialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(Open) Open.Modal).ToList
                                           Dialog.Controls.OfType(Of ComboBox).First(Function(Box) Box.DropDownStyle = ComboBoxStyle.DropDown).Text = Path
                                           CType(Dialog.AcceptButton, Button).PerformClick()
                                       Next
                                   End Sub
            Clock.Start()
            For Each Run In {(Source, "Create Defaults File only", 2), (Target, "Load Defaults file and use to this system only", 1)}
                Using Wizard As New QUALEZATools.frm_default_mgr
                    Wizard.Import(Run.Item1)
                    Wizard.Show()
                    Wizard.Controls.OfType(Of RadioButton).First(Function(Choice) Choice.Text = Run.Item2).Checked = True
                    For Click As Integer = 1 To Run.Item3
                        CType(Wizard.Controls.Find("btn_next", True)(0), Button).PerformClick()
                    Next
                End Using
            Next
        End Using
        Assert.Equal({"0.35", "24.00"}, {Target.Cu, Target.Dmin})
        Assert.Same(Outfall, Target.Elements.Values.Cast(Of Object).Single)
    End Sub

End Class
