Imports Xunit
Imports TELRORIA
Imports System.Drawing.Printing

Public Class MainWindowTests

    ' A picture file of two colour blocks side by side, each Block pixels square.
    Private Shared Function Picture(ByVal Name As String, ByVal Left As Color, ByVal Right As Color, ByVal Block As Integer) As String
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath, "mainwindowtests_" & Name & ".png")
        Using bmp As New Bitmap(Block * 2, Block)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.FillRectangle(New SolidBrush(Left), 0, 0, Block, Block)
                g.FillRectangle(New SolidBrush(Right), Block, 0, Block, Block)
            End Using
            bmp.Save(FileName, Imaging.ImageFormat.Png)
        End Using
        Return FileName
    End Function

    ' A shown background image at (X, Y) at the size of a Picture, as the image manager stores one.
    Private Shared Function Shown(ByVal FileName As String, ByVal X As Integer, ByVal Y As Integer, ByVal Block As Integer) As tagged_image
        Dim img As New tagged_image
        img.filename = FileName
        img.Screen_X = X
        img.Screen_Y = Y
        img.Screen_Width = Block * 2
        img.Screen_Height = Block
        img.Aspect = 0.5F
        img.Enabled = True
        Return img
    End Function

    ' The outfall and one sewer of each shape under it.
    Private Shared Function SmallNetwork() As QUALEZASystem
        ' No rainfall and no ground elevation: every input stays empty, as a drawn pair's are.
        Dim sys As QUALEZASystem = Networks.NewSystem(returnPeriod:="", oneHourDepth:="")
        sys.Name = "Printed"
        Dim outfall As QUALEZASystem.ManholeSewer = Networks.AddOutfall(sys, ground:="", withSystemDefaults:=True)
        outfall.ParentConnectPoint = New PointF(10, 50)
        outfall.ChildConnectPoint = New PointF(40, 50)
        Dim Shapes() As UDSMathStructures.SewerType = {UDSMathStructures.SewerType.CIRCULAR, UDSMathStructures.SewerType.BOX, UDSMathStructures.SewerType.ELLIPSE}
        For n As Integer = 1 To 3
            Dim ms As QUALEZASystem.ManholeSewer = Networks.AddSewer(sys, outfall.ChildConnectPoint, New PointF(40 + 30 * n, 50 + 10 * n))
            ms.ApplyDefaults()
            ms.Sewer_Type = Shapes(n - 1)
            ms.Parent = outfall
            outfall.Children.AddElement(ms)
        Next
        Return sys
    End Function

    ' The input printer as the main window makes it, noting each page's first line; Report gives
    ' the text its BeginPrint lays out for the pages.
    Private Class NotedInputPrinter
        Inherits QUALEZA.QUALEZA_InputPrinter
        Public ReadOnly PageStarts As New List(Of String)

        Public Shared Function Report(ByVal sys As FSASystem) As List(Of String)
            Dim Printer As New NotedInputPrinter
            Printer.Initalize(sys)
            Printer.BeginPrint(Nothing, Nothing)
            Dim Lines As New List(Of String)
            While Printer.LineBuffer IsNot Nothing
                Lines.Add(Printer.LineBuffer)
                Printer.LineBuffer = Printer.MyReader.ReadLine
            End While
            Printer.Dispose()
            Return Lines
        End Function

        Protected Overrides Sub PrintPage(ByVal s As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            PageStarts.Add(LineBuffer)
            MyBase.PrintPage(s, e)
        End Sub
    End Class

    ' What the program's Autosave module answers (a Friend module of the main program).
    Private Shared Function Autosave(ByVal Name As String, ParamArray Args() As Object) As Object
        Dim AutosaveModule As Type = Reflection.Assembly.Load("QUALEZA2009").GetType("TELRORIA.Autosave")
        Return AutosaveModule.GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Args)
    End Function

    <Fact>
    Public Sub AutosaveNamesTheEditedFileAndRestoresTheSystemWithItsImages()
        Dim sys As QUALEZASystem = SmallNetwork()
        ' A background image as the palette holds it once drawn: loaded into a bitmap.
        Dim img As tagged_image = Shown(Picture("autosave", Color.Lime, Color.Blue, 10), 5, 5, 10)
        tagged_image.Update_Image(img)
        sys.image_list.Add(img)
        Dim AutosaveFile As String = CStr(Autosave("GenerateAutosaveFilename"))
        Try
            Autosave("RemoveAutoSaveFile")
            Assert.Equal("NONE", Autosave("CheckForValidAutoSaveFile"))

            Autosave("MakeAutoSave", sys, "")
            Assert.Equal("NEW", Autosave("CheckForValidAutoSaveFile"))
            Autosave("MakeAutoSave", sys, "/data/storm.bsd")
            Assert.Equal("/data/storm.bsd", Autosave("CheckForValidAutoSaveFile"))

            Dim Restored As QUALEZASystem = CType(Autosave("LoadAutoSave"), QUALEZASystem)
            Assert.Equal("Printed", Restored.Name)
            Assert.Equal(4, Restored.Elements.Count)
            Assert.Equal(Color.Blue.ToArgb, Restored.image_list.getImageFromKey(img.Key).Image.GetPixel(15, 5).ToArgb)

            ' One changed byte no longer matches the stored hash.
            Dim Saved() As Byte = IO.File.ReadAllBytes(AutosaveFile)
            Saved(Text.Encoding.ASCII.GetString(Saved).IndexOf("storm")) = AscW("S"c)
            IO.File.WriteAllBytes(AutosaveFile, Saved)
            Assert.Null(Autosave("LoadAutoSave"))

            ' A damaged file is no autosave at all.
            IO.File.WriteAllText(AutosaveFile, "not an autosave")
            Assert.Equal("NONE", Autosave("CheckForValidAutoSaveFile"))
            Assert.Null(Autosave("LoadAutoSave"))

            Autosave("RemoveAutoSaveFile")
            Assert.False(IO.File.Exists(AutosaveFile))
            Assert.Equal("NONE", Autosave("CheckForValidAutoSaveFile"))
        Finally
            Autosave("RemoveAutoSaveFile")
        End Try
    End Sub

    <Fact>
    Public Sub InputPrinterNamesEachSewerShapeAndPagesEveryLine()
        Dim sys As QUALEZASystem = SmallNetwork()
        Dim Report As List(Of String) = NotedInputPrinter.Report(sys)
        Dim Geometry As Integer = Report.IndexOf("Sewer Geometry")
        Dim Shapes As List(Of String) = Report.Skip(Geometry + 2).Where(Function(l) l.Trim <> "").Select(Function(l) String.Join(" ", l.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Take(2))).ToList
        Dim Named As New Dictionary(Of UDSMathStructures.SewerType, String) From {{UDSMathStructures.SewerType.CIRCULAR, "Round"}, {UDSMathStructures.SewerType.BOX, "Box"}, {UDSMathStructures.SewerType.ELLIPSE, "Ellipse"}}
        Dim Expected = From ms In sys.Elements.Values.Cast(Of QUALEZASystem.ManholeSewer)() Where ms.SewerNumber <> 0 Select ms.SewerNumber & " " & Named(ms.Sewer_Type)
        Assert.Equal(Expected.OrderBy(Function(l) l).ToArray, Shapes.OrderBy(Function(l) l).ToArray)

        ' Printed as the preview prints it, on a small page: each page carries on from the line the
        ' one before could not fit, and no line is left over.
        Dim Printer As New NotedInputPrinter
        Dim Document As PrintDocument = Printer.Initalize(sys)
        Document.DefaultPageSettings.PaperSize = New PaperSize("Small", 300, 400)
        Document.DefaultPageSettings.Margins = New Margins(20, 20, 20, 20)
        Dim PerPage As Integer = 0
        AddHandler Document.PrintPage, Sub(s, e) PerPage = CInt(Math.Floor(e.MarginBounds.Height / New Font("Courier New", 8).GetHeight(e.Graphics)))
        Dim Preview As New PreviewPrintController
        Document.PrintController = Preview
        Document.Print()
        Dim Pages() As PreviewPageInfo = Preview.GetPreviewPageInfo
        Printer.Dispose()

        Assert.True(PerPage > 0 And PerPage < Report.Count)
        Assert.Equal(CInt(Math.Ceiling(Report.Count / PerPage)), Pages.Length)
        Assert.Equal(Pages.Length, Printer.PageStarts.Count)
        For p As Integer = 0 To Pages.Length - 1
            Assert.Equal(Report(p * PerPage), Printer.PageStarts(p))
        Next
        ' Each page carries ink.
        For Each Page As PreviewPageInfo In Pages
            Dim bmp As Bitmap = CType(Page.Image, Bitmap)
            Dim Inked As Boolean = False
            For x As Integer = 0 To bmp.Width - 1 Step 2
                For y As Integer = 0 To bmp.Height - 1 Step 2
                    If bmp.GetPixel(x, y).GetBrightness < 0.5 Then Inked = True
                Next
            Next
            Assert.True(Inked)
        Next
    End Sub

    <Fact>
    Public Sub PrintLayoutShowsTheElementsAtTheRightAndBottomOfTheDrawing()
        ' The main window's own system: a sewer at the drawing's top left and one at its bottom right.
        Dim MainForm As Form = Networks.MainWindow()
        Try
            Dim Sys As QUALEZASystem = Networks.CurrentSystem(MainForm)
            Sys.is_loading = True
            Networks.AddSewer(Sys, New PointF(0, 0), New PointF(10, 10))
            Networks.AddSewer(Sys, New PointF(90, 90), New PointF(100, 100))
            ' Previewed as Print Layout does, on a page whose 200x200 margin area gives scale 2: the
            ' bottom right sewer lands from (230, 230) to (250, 250), in the page's last third.
            Dim Layout As PrintDocument = CType(MainForm.GetType.GetProperty("pdLayout", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(MainForm), PrintDocument)
            Layout.DefaultPageSettings.PaperSize = New PaperSize("Small", 300, 300)
            Layout.DefaultPageSettings.Margins = New Margins(50, 50, 50, 50)
            Dim Preview As New PreviewPrintController
            Layout.PrintController = Preview
            Layout.Print()
            Dim Page As Bitmap = CType(Preview.GetPreviewPageInfo(0).Image, Bitmap)
            Dim Inked As Boolean = False
            For x As Integer = Page.Width * 2 \ 3 To Page.Width - 1
                For y As Integer = Page.Height * 2 \ 3 To Page.Height - 1
                    If Page.GetPixel(x, y).GetBrightness < 0.5 Then Inked = True
                Next
            Next
            Assert.True(Inked)
        Finally
            MainForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub BackgroundImagesAreKeyedAndDrawnUnderTheNetworkWhenShown()
        Dim sys As QUALEZASystem = SmallNetwork()
        sys.BackgroundColor = Color.White
        Dim Green As tagged_image = Shown(Picture("green", Color.Lime, Color.Lime, 20), 40, 50, 20)
        Dim Blue As tagged_image = Shown(Picture("blue", Color.Blue, Color.Blue, 20), 100, 0, 20)
        Dim Third As tagged_image = Shown(Picture("third", Color.Red, Color.Red, 20), 0, 0, 20)
        ' Every image comes with the key tgimg0; the list numbers on the ones that clash.
        Assert.True(sys.image_list.Add(Third))
        Assert.True(sys.image_list.Add(Green))
        Assert.True(sys.image_list.Add(Blue))
        Assert.Equal({"tgimg0", "tgimg1", "tgimg2"}, {Third.Key, Green.Key, Blue.Key})
        ' Removing one leaves the others found by their keys.
        Assert.True(sys.image_list.Remove(Third))
        Assert.False(sys.image_list.Remove(Third))
        Assert.True(sys.image_list.Contains(Green))
        Assert.Same(Blue, sys.image_list.getImageFromKey("tgimg2"))
        Assert.Equal(2, sys.image_list.Count)
        ' The list takes images up to its maximum and no more.
        sys.image_list.Max_Images = 3
        Assert.True(sys.image_list.Add(Third))
        Assert.False(sys.image_list.Add(Green))
        Assert.True(sys.image_list.Remove(Third))

        Dim Drawn As Func(Of Bitmap) = Function()
                                          Dim bmp As New Bitmap(200, 120)
                                          Using g As Graphics = Graphics.FromImage(bmp)
                                              sys.Draw(g, New Rectangle(0, 0, 200, 120), False)
                                          End Using
                                          Return bmp
                                      End Function
        ' Green lies under the sewers (which run down from (40, 50) at a slope of one in three).
        Assert.Equal(Color.White.ToArgb, Drawn().GetPixel(75, 52).ToArgb)
        sys.image_list.draw_bg_images = True
        Dim Shows As Bitmap = Drawn()
        Assert.Equal(Color.Lime.ToArgb, Shows.GetPixel(75, 52).ToArgb)
        Assert.True(Shows.GetPixel(55, 55).GetBrightness < 0.5)
        Assert.Equal(Color.Blue.ToArgb, Shows.GetPixel(120, 10).ToArgb)
        ' Hidden and shown again, blue is loaded anew.
        Blue.Enabled = False
        Blue.Enabled = True
        Assert.Equal(Color.Blue.ToArgb, Drawn().GetPixel(120, 10).ToArgb)

        ' Panned so that green has gone and blue starts at the left edge.
        sys.PanFactor = New PointF(100, 0)
        Dim Panned As Bitmap = Drawn()
        Assert.Equal(Color.Blue.ToArgb, Panned.GetPixel(20, 10).ToArgb)
        Assert.Equal(Color.White.ToArgb, Panned.GetPixel(60, 10).ToArgb)
    End Sub

    <Fact>
    Public Sub ImageInGrayscaleAndUnderOpacityIsLightenedTowardsWhite()
        ' Green and blue blocks, drawn in gray (0.3 R + 0.59 G + 0.11 B) then at 60 percent
        ' opacity: each channel moves 40 percent of the way to white.
        Dim img As tagged_image = Shown(Picture("gray", Color.Lime, Color.Blue, 10), 0, 0, 10)
        img.draw_grayscale = True
        Assert.True(tagged_image.Update_Image(img))
        Assert.Equal(Color.FromArgb(150, 150, 150).ToArgb, img.Image.GetPixel(4, 5).ToArgb)
        Assert.Equal(Color.FromArgb(28, 28, 28).ToArgb, img.Image.GetPixel(15, 5).ToArgb)

        img.opacity = 60
        Assert.True(tagged_image.Update_Image(img))
        Assert.Equal(Color.FromArgb(192, 192, 192).ToArgb, img.Image.GetPixel(4, 5).ToArgb)
        Assert.Equal(Color.FromArgb(119, 119, 119).ToArgb, img.Image.GetPixel(15, 5).ToArgb)
    End Sub

End Class
