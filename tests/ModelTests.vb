Imports Xunit
Imports TELRORIA

''' <summary>
''' Tests in one xUnit collection run one after another, not in parallel. These tests show real main
''' windows and change the shared QUALEZA_Constants.ModelOptsArray, so running them in turn keeps
''' one test's options out of another's report.
''' </summary>
<Collection("UDSMath211")>
Public Class ModelTests

    ' A pair of the shared inputs, named.
    Private Shared Function Pair(ByVal sys As QUALEZASystem, ByVal parent As QUALEZASystem.ManholeSewer, ByVal name As String, ByVal area As String, ByVal ground As String, ByVal invert As String) As QUALEZASystem.ManholeSewer
        ' AddPair sets the inputs the tests share and links the pair under parent, but gives it no
        ' name, so Pair adds one below.
        Dim ms As QUALEZASystem.ManholeSewer = Networks.AddPair(sys, parent, area, ground, invert)
        ' Drawing a new pair reads its numbers, which gives it the next free ones.
        Assert.Equal(ms.ManholeNumber, ms.SewerNumber)
        ' The report tests find the branch's table row by "<td>Leaf</td>", so the name set here is
        ' what they search for.
        ms.Name = name
        Return ms
    End Function

    ' The outfall (sewer 0) with a main sewer and two branches into it; returns the 6 acre branch.
    Private Shared Function BuildNetwork(ByVal sys As QUALEZASystem) As QUALEZASystem.ManholeSewer
        ' WithRainfall defaults to a 5 year return period and a 1.5 one hour depth, so the network
        ' starts valid; the error test later sets the depth to "0".
        Networks.WithRainfall(sys)
        ' The outfall sits at ground 100 without system defaults. Main is 2 acres at ground 101
        ' with invert 92, and both branches drain into it.
        Dim main As QUALEZASystem.ManholeSewer = Pair(sys, Networks.AddOutfall(sys), "Main", "2", "101", "92")
        Pair(sys, main, "East", "3", "102", "93.2")
        ' Leaf (6 acres, invert 93.5) is returned because it is the row the report checks look up
        ' and compare with the engine's numbers.
        Return Pair(sys, main, "Leaf", "6", "103", "93.5")
    End Function

    ' What ModelMenuClick does with the chosen Run Model item before the model's own dialog.
    Private Shared Function ValidateFromMenu(ByVal MainForm As Form, ByRef Model As Model.QUALEZA_model) As Boolean
        ' This takes the first sub-item of the "&Run Model" menu. The next assertion pins it to
        ' the QUALEZA interface, so a reordered menu fails there instead of validating another
        ' model.
        Dim Item As MenuItem = MainForm.Menu.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = "&Run Model").MenuItems(0)
        Assert.Equal("&1 QUALEZA Math Model Interface", Item.Text)
        ' The item is held only as a MenuItem, so its AttachedModelType property is read
        ' late-bound through CallByName.
        Dim ModelType As Type = CType(CallByName(Item, "AttachedModelType", CallType.Get), Type)
        ' A fresh model is created from the item's type and handed back through ByRef, so a caller
        ' can run it after validation. Passing Nothing discards it.
        Model = CType(ModelType.Assembly.CreateInstance(ModelType.FullName), Model.QUALEZA_model)
        ' ValidateSystem is a private instance method, so it is reached through reflection. True
        ' means validation passed and the run may go ahead.
        Return CBool(MainForm.GetType.GetMethod("ValidateSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm, New Object() {Model, True}))
    End Function

    Private Shared Function PanelLines(ByVal MainForm As Form) As List(Of String)
        ' The True argument makes Find search the whole control tree for the validation list. Each
        ' entry's text is returned so assertions can match whole lines.
        Return CType(MainForm.Controls.Find("lstValidate", True)(0), ListBox).Items.Cast(Of Object).Select(Function(i) i.ToString).ToList
    End Function

    ' A written report page's title, headings and contents links, in order (each up to its first colon).
    Private Shared Function Outline(ByVal File As String) As String
        ' The lookbehind takes text after "<h1>", "<h2>" or an href quote, up to the first "<",
        ' quote or colon. So "Manhole Input Summary:" yields "Manhole Input Summary" and a link
        ' yields "#systemInput". The pieces are joined with "|" so a whole page compares as one
        ' string.
        Return String.Join("|", Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(File), "(?<=<h1>|<h2>|<a href="")[^<"":]*").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Value))
    End Function

    <Fact>
    Public Sub NetworkWithAnErrorAnswersInTheValidationPanel()
        ' The main window as Startup.Main shows it, holding the network in its own new system.
        Dim MainForm As Form = Networks.MainWindow()
        Dim Sys As QUALEZASystem = Networks.CurrentSystem(MainForm)
        Try
            BuildNetwork(Sys)
            ' A zero depth is the error that the panel line asserted two lines below names.
            Sys.IForm_P1 = "0"
            ' Validation must fail before any run, so no model is kept.
            Assert.False(ValidateFromMenu(MainForm, Nothing))
            Assert.Contains("(Error) System: One hour rainfall depth must be greater than 0!", PanelLines(MainForm))
            ' The error must also be shown: the panel visible and the split container's second
            ' panel expanded. Otherwise the line would sit in a hidden list.
            Assert.True(MainForm.Controls.Find("pnlValidate", True)(0).Visible)
            Assert.False(CType(MainForm.Controls.Find("spnlValidate", True)(0), SplitContainer).Panel2Collapsed)
        Finally
            ' Disposing in Finally closes the shown window even when an assertion fails.
            MainForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ValidatedNetworkRunsAndItsReportHoldsEverySectionWithTheResults()
        Dim MainForm As Form = Networks.MainWindow()
        Dim Sys As QUALEZASystem = Networks.CurrentSystem(MainForm)
        ' A GUID in "N" form (32 hex digits, no dashes) gives each run its own report file in the
        ' temp folder.
        Dim File As String = IO.Path.Combine(IO.Path.GetTempPath, "modeltests_" & Guid.NewGuid.ToString("N") & ".html")
        Try
            Dim Leaf As QUALEZASystem.ManholeSewer = BuildNetwork(Sys)
            Dim Model As Model.QUALEZA_model = Nothing
            Assert.True(ValidateFromMenu(MainForm, Model))
            ' Only lines starting "(Error)" are ruled out; other lines may still appear.
            Assert.DoesNotContain(PanelLines(MainForm), Function(l) l.StartsWith("(Error)"))
            ' 93.0 is the tailwater elevation. The System Input Summary is expected to show it as
            ' "93.00".
            Assert.Equal("Model ran Sucessfully", Model.ModelLite(CType(Sys, FSASystem), 93.0))
            ' make_HTML fills template.html and writes the page to File, returning True when it
            ' does.
            Assert.True(Model.make_HTML(Sys, File))

            ' template.html's markers are replaced by the sections in order, and each holds the
            ' branch's row with the engine's numbers.
            Dim Html As String = IO.File.ReadAllText(File)
            ' A marker left in the page would mean the template was not filled.
            Assert.DoesNotContain("<!-- UDS2010:DOCTITLE -->", Html)
            Dim Sections() As String = {"System Input Summary", "Manhole Input Summary:", "Manhole Output Summary:", "Sewer Input Summary:", "Sewer Flow Summary:", "Sewer Sizing Summary:", "Grade Line Summary:", "Excavation Estimate:"}
            ' Each Numbers(i) goes with Sections(i). Fixed values are inputs or expected sizes;
            ' the rest are read from Leaf after the run and formatted to two decimals as the
            ' report writes them.
            Dim Numbers() As String = {"93.00", "6.00", Leaf.Sewer_Calc_Qlocal.ToString("0.00"), "93.50", Leaf.Sewer_Calc_Qtotal.ToString("0.00"), "24.00 in", Leaf.Sewer_EU.ToString("0.00"), Leaf.ExInfo_Vex.ToString("0.00")}
            For i As Integer = 0 To Sections.Length - 1
                Dim Start As Integer = Html.IndexOf("<h2>" & Sections(i) & "</h2>")
                ' A section runs from its heading to the next heading, or to the page end for the
                ' last. Finish > Start therefore also proves the sections come in this order.
                Dim Finish As Integer = If(i < Sections.Length - 1, Html.IndexOf("<h2>" & Sections(i + 1) & "</h2>"), Html.Length)
                Assert.True(Start > 0 AndAlso Finish > Start, Sections(i))
                Dim Section As String = Html.Substring(Start, Finish - Start)
                If i > 0 Then
                    ' The section is cut down to Leaf's row, from its name cell to that row's
                    ' first "</tr>", so the number must be in the same row.
                    Section = Section.Substring(Section.IndexOf("<td>Leaf</td>"))
                    Section = Section.Substring(0, Section.IndexOf("</tr>"))
                    ' Prefixing "<td>" means the number must open a cell, not just appear inside
                    ' another value.
                    Assert.Contains("<td>" & Numbers(i), Section)
                Else
                    ' The system section has no per-sewer rows, so the tailwater is checked right
                    ' after its label span.
                    Assert.Contains("Tailwater Elevation (ft): </span>" & Numbers(i), Section)
                End If
            Next
            ' Dividing by 27 turns cubic feet into cubic yards, rounded to a whole number; for
            ' example, 2700 gives "100 cubic yards.".
            Assert.Contains((CDbl(Sys.exInfo_Vol) / 27).ToString("0") & " cubic yards.", Html)
            Assert.Contains("<a href=""#excavationEstimate"">Excavation Estimate</a>", Html)
        Finally
            MainForm.Dispose()
            ' File.Delete does not throw when the file was never written, so cleanup is the same
            ' whether or not make_HTML got that far.
            IO.File.Delete(File)
        End Try
    End Sub

    <Fact>
    Public Sub ResultsCommitAndRevertByTheirFlagsAndTheRunTurnsStaleOnAnInputChange()
        ' A plain system with no window: commit and revert are exercised directly.
        Dim Sys As New QUALEZASystem
        Dim Leaf As QUALEZASystem.ManholeSewer = BuildNetwork(Sys)
        ' A system that has not been run yet is not a valid run.
        Assert.Equal(QUALEZASystem.YesNo.No, Sys.Valid_Model_Run)
        Assert.Equal("Model ran Sucessfully", New Model.QUALEZA_model().ModelLite(CType(Sys, FSASystem), 93.0))
        Assert.Equal(QUALEZASystem.YesNo.Yes, Sys.Valid_Model_Run)
        Leaf.Sewer_N = "0.014"
        ' Changing Manning's n makes the run stale.
        Assert.Equal(QUALEZASystem.YesNo.No, Sys.Valid_Model_Run)
        Leaf.Sewer_N = "0.013"
        ' Putting n back restores Yes. Validity follows whether the inputs match those of the last
        ' run, not merely whether anything was edited.
        Assert.Equal(QUALEZASystem.YesNo.Yes, Sys.Valid_Model_Run)

        ' frmTargetBox's two check boxes: flows, then sizes, each group alone.
        Sys.commitModelResults(True, False)
        ' Committing flows copies the calculated values into the input fields as two-decimal text,
        ' leaving the size fields untouched at "0.00".
        Assert.Equal(Leaf.Sewer_Calc_Qtotal.ToString("0.00"), Leaf.Sewer_Qtotal)
        Assert.Equal(Leaf.Sewer_Calc_Qlocal.ToString("0.00"), Leaf.Sewer_Qlocal)
        Assert.Equal("0.00", Leaf.Sewer_Rise)
        Sys.commitModelResults(False, True)
        ' Committing sizes writes the 24 inch circular size into both rise and span.
        Assert.Equal("24.00", Leaf.Sewer_Rise)
        Assert.Equal("24.00", Leaf.Sewer_Span)
        ' The committed sizes are new inputs, so the run no longer matches them.
        Assert.Equal(QUALEZASystem.YesNo.No, Sys.Valid_Model_Run)

        ' Reverting flows returns them to "0.00" and leaves the committed sizes in place; each
        ' flag reverts only its own group.
        Sys.revertModelResults(True, False)
        Assert.Equal("0.00", Leaf.Sewer_Qtotal)
        Assert.Equal("0.00", Leaf.Sewer_Qlocal)
        Assert.Equal("24.00", Leaf.Sewer_Rise)
        Sys.revertModelResults(False, True)
        Assert.Equal("0.00", Leaf.Sewer_Rise)
        Assert.Equal("0.00", Leaf.Sewer_Span)
    End Sub

    <Fact>
    Public Sub AdvancedModelOptionsDialogChoiceIsKept()
        ' ModelOptsArray is shared state, so the current array is kept and put back in Finally.
        Dim Kept() As Boolean = QUALEZA_Constants.ModelOptsArray
        Try
            Using Dialog As New Adv_Model_options
                Dialog.Import(Kept)
                ' Import then Export round-trips the dialog's check boxes, so Chosen starts as the
                ' current options.
                Dim Chosen() As Boolean = Dialog.Export()
                Chosen(QUALEZA_Constants.rpt_option_index.NoReport) = True
                QUALEZA_Constants.ModelOptsArray = Chosen
            End Using
            ' ManageModelOpts reads the stored option back by index, so True shows the dialog's
            ' export was kept.
            Assert.True(QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.NoReport))
        Finally
            QUALEZA_Constants.ModelOptsArray = Kept
        End Try
    End Sub

    ' Only Report Sub Basin Information ticked (with its Manhole Information box), as the dialog exports it.
    <Fact>
    Public Sub ReportHoldsOnlyTheChosenSections()
        Dim Kept() As Boolean = QUALEZA_Constants.ModelOptsArray
        Dim File As String = IO.Path.Combine(IO.Path.GetTempPath, "modeltests_" & Guid.NewGuid.ToString("N") & ".html")
        Try
            Dim Sys As New QUALEZASystem
            BuildNetwork(Sys)
            ' There is one entry per option, 13 in all; only indices 2 and 3 are set.
            QUALEZA_Constants.ModelOptsArray = {False, False, True, True, False, False, False, False, False, False, False, False, False}
            Assert.True(New Model.QUALEZA_model().make_HTML(Sys, File))
            ' With only those options the page holds its title, the summary and contents headings,
            ' two links and just those two sections.
            Assert.Equal("QUALEZA Math Model Interface Results|QualeZa Results Summary|Contents|#documentTop|#systemInput|#manholeInput|System Input Summary|Manhole Input Summary", Outline(File))
        Finally
            QUALEZA_Constants.ModelOptsArray = Kept
            IO.File.Delete(File)
        End Try
    End Sub

    ' Multi-Page HTML with every box ticked: the manhole, sewer and summary sections on pages 1 to 3.
    <Fact>
    Public Sub MultiPageReportIsThreeLinkedPages()
        Dim Kept() As Boolean = QUALEZA_Constants.ModelOptsArray
        ' There is no extension here because the later pages are written beside the first as
        ' Base_2.html and Base_3.html.
        Dim Base As String = IO.Path.Combine(IO.Path.GetTempPath, "modeltests_" & Guid.NewGuid.ToString("N"))
        Try
            Dim Sys As New QUALEZASystem
            BuildNetwork(Sys)
            QUALEZA_Constants.ModelOptsArray = {False, True, True, True, True, True, True, True, True, True, True, True, True}
            Assert.True(New Model.QUALEZA_model().make_HTML(Sys, Base & ".html"))
            Dim Name As String = IO.Path.GetFileName(Base)
            ' The first page's contents link to its own anchors and then to the other pages by
            ' bare file name, with no folder.
            Assert.Equal("QUALEZA Math Model Interface Results|QualeZa Results Summary|Contents|#documentTop|#systemInput|#manholeInput|#manholeOutput|" & Name & "_2.html|" & Name & "_3.html|System Input Summary|Manhole Input Summary|Manhole Output Summary", Outline(Base & ".html"))
            ' Later pages carry the title and contents but no results-summary heading.
            Assert.Equal("QUALEZA Math Model Interface Results|Contents|#sewerInput|#sewerFlow|#sewerSizing|Sewer Input Summary|Sewer Flow Summary|Sewer Sizing Summary", Outline(Base & "_2.html"))
            Assert.Equal("QUALEZA Math Model Interface Results|Contents|#eglSummary|#excavationEstimate|Grade Line Summary|Excavation Estimate", Outline(Base & "_3.html"))
        Finally
            QUALEZA_Constants.ModelOptsArray = Kept
            ' All three pages are removed, including any that were never written.
            For Each Page As String In {".html", "_2.html", "_3.html"}
                IO.File.Delete(Base & Page)
            Next
        End Try
    End Sub

End Class
