Imports Xunit
Imports TELRORIA
Imports QUALEZA.SWMMIO

' WinForms under Mono is not thread-safe, and the tests show forms and modal dialogs: they run one
' at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Round trips through the BSD binary form, the BSD XML form and the DAT form, each compared with a
''' system built in memory; files go to the temp folder and every dialog is closed through
''' DialogCloser.
''' </summary>
Public Class FileTests

    ' The savers and loaders answer through MsgBox and dlgValidatorResults. A timer on the test's
    ' thread keeps ticking inside their modal loops; it notes each dialog's text and closes it.
    Private Class DialogCloser
        Implements IDisposable
        ''' <summary>
        ''' Each closed dialog's text in the order the timer found it, so tests can assert counts
        ''' and contents per save or load; tests clear it between steps.
        ''' </summary>
        Public ReadOnly Texts As New List(Of String)
        ''' <summary>
        ''' A Tick handler runs on the thread that made the timer, through its message loop, so
        ''' ticks arrive while MsgBox or ShowDialog pumps messages on the test thread.
        ''' </summary>
        Private WithEvents Clock As New Timer With {.Interval = 100}

        Public Sub New()
            ' Started at construction, so a Using block covers every save and load inside it.
            Clock.Start()
        End Sub

        Private Sub Clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clock.Tick
            ' OpenForms is copied with ToList first, so closing a form cannot change the
            ' collection being walked.
            For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList
                ' Only modal forms are taken, leaving modeless windows open; forms owned by
                ' another thread are skipped.
                If Dialog.Modal AndAlso Not Dialog.InvokeRequired Then
                    Dim Text As New Text.StringBuilder
                    ' When the dialog type has a non-public instance field msgbox_text, its value
                    ' is the message; otherwise the text is gathered from the control tree.
                    Dim MessageField As Reflection.FieldInfo = Dialog.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    If MessageField IsNot Nothing Then Text.Append(MessageField.GetValue(Dialog)) Else AppendText(Dialog, Text)
                    Texts.Add(Text.ToString)
                    ' Closing a modal form ends its ShowDialog loop, so the code that showed it
                    ' carries on.
                    Dialog.Close()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Depth first: each child's Text on its own line, then a list box's items, then that
        ''' child's own children, so a list of validator results ends up in the captured text.
        ''' </summary>
        Private Shared Sub AppendText(ByVal Parent As Control, ByVal Text As Text.StringBuilder)
            For Each Child As Control In Parent.Controls
                Text.AppendLine(Child.Text)
                If TypeOf Child Is ListBox Then
                    For Each Item As Object In CType(Child, ListBox).Items
                        Text.AppendLine(Item.ToString)
                    Next
                End If
                AppendText(Child, Text)
            Next
        End Sub

        ''' <summary>
        ''' Stops the timer so no tick fires after the test leaves its Using block.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Clock.Stop()
            Clock.Dispose()
        End Sub
    End Class

    ' A pair of the shared inputs, with every other input set to a value of its own.
    Private Shared Function AddPair(ByVal sys As QUALEZASystem, ByVal parent As QUALEZASystem.ManholeSewer, ByVal n As Integer, ByVal x As Single, ByVal y As Single) As QUALEZASystem.ManholeSewer
        ' For n = 1 the shared pair gets the strings "2.25", "106.5", "101" and "225"; each n
        ' gives different values, so a swapped element shows up in AssertSame.
        Dim ms As QUALEZASystem.ManholeSewer = Networks.AddPair(sys, parent, (1 + n).ToString & ".25", (104 + n * 2).ToString & ".5", (100 + n).ToString, (200 + n * 25).ToString)
        ms.Name = "Pair " & ms.ManholeNumber
        ms.Notes = "sewer " & ms.SewerNumber
        ms.Sewer_ElevType = QUALEZASystem.ManholeSewer.ElevDatum.Crown
        ' Set before the rise and span: a box's rise and span are entered in feet.
        If n = 2 Then ms.Sewer_Type = UDSMathStructures.SewerType.BOX
        ms.Basin_Lo = (90 + n * 10).ToString
        ms.Basin_Lf = (300 + n).ToString
        ms.Basin_Vf = "2.5"
        ' n followed by ".5", so pair 3 gets "3.5".
        ms.Sewer_Qtotal = n.ToString & ".5"
        ms.Sewer_Qlocal = "0.75"
        ms.Sewer_Rise = If(n = 2, "3", "24")
        ms.Sewer_Span = If(n = 2, "4", "24")
        ' Joining the parent has given the pair the parent's child point as its own parent point.
        ms.ChildConnectPoint = New PointF(x, y)
        Return ms
    End Function

    ' The outfall with a main line of two pairs, a branch and a box sewer, every setting of the
    ' system filled in, and two background images (one drawn, one switched off).
    Private Shared Function BuildNetwork() As QUALEZASystem
        Dim sys As QUALEZASystem = Networks.NewSystem(returnPeriod:="10")
        sys.Name = "Round Trip"
        sys.Description = "four pairs under one outfall"
        sys.HGL_o = "98.5"
        sys.Dmin = "18"
        sys.ZENDELIXTc = QUALEZASystem.YesNo.Yes
        sys.BackgroundColor = Color.FromArgb(255, 240, 230, 200)
        sys.ScaleMultiplier = 1.5F
        sys.PanFactor = New PointF(3, 4)
        ' The outfall's points are set here; AddPair sets only a pair's child point.
        Dim outfall As QUALEZASystem.ManholeSewer = Networks.AddOutfall(sys, withSystemDefaults:=True)
        outfall.Name = "Outfall"
        outfall.ParentConnectPoint = New PointF(60, 300)
        outfall.ChildConnectPoint = New PointF(100, 300)
        ' main1 hangs on the outfall; pair 2 hangs on main1 and pair 3 on pair 2, while pair 4 is
        ' a second branch on main1.
        Dim main1 As QUALEZASystem.ManholeSewer = AddPair(sys, outfall, 1, 200, 300)
        AddPair(sys, AddPair(sys, main1, 2, 300, 300), 3, 400, 320)
        AddPair(sys, main1, 4, 200, 150)

        ' A 40 by 30 PNG gives both images a real file; only the shown one is passed to
        ' Update_Image.
        Dim picture As String = IO.Path.Combine(IO.Path.GetTempPath, "filetests_bg.png")
        Using bmp As New Bitmap(40, 30)
            bmp.Save(picture, Imaging.ImageFormat.Png)
        End Using
        Dim shown As New tagged_image
        shown.filename = picture
        shown.Caption = "site plan"
        shown.Cap_Loc = tagged_image.Caption_Location.Top
        shown.Screen_X = 10
        shown.Screen_Y = 20
        shown.Screen_Height = 90
        shown.Use_Custom_Ratio = True
        shown.Aspect = 0.75F
        shown.draw_grayscale = True
        shown.opacity = 60
        shown.Enabled = True
        tagged_image.Update_Image(shown)
        sys.image_list.Add(shown)
        Dim hidden As New tagged_image
        hidden.filename = picture
        hidden.Screen_Width = 50
        hidden.Screen_Height = 60
        hidden.Aspect = 1.2F
        sys.image_list.Add(hidden)
        Return sys
    End Function

    ''' <summary>
    ''' Read through CallByName, so each name must match a public property of QUALEZASystem or
    ''' ManholeSewer exactly.
    ''' </summary>
    Private Shared ReadOnly LegacySettings() As String = {"Name", "Description", "MinBuriedFt", "Dmin", "Vmax", "Vmin", "exInfo_Wmin", "exInfo_Ss", "Kd", "Lmax_r", "Lmax_u", "Cu", "ZENDELIXTc", "IType", "retPd", "IForm_P1", "IForm_A", "IForm_B", "IForm_C"}
    Private Shared ReadOnly LegacyInputs() As String = {"SewerNumber", "Manhole_Zu", "Sewer_Qtotal", "Sewer_Qlocal", "Basin_A", "Basin_C", "Basin_C5", "Basin_Lo", "Basin_So", "Basin_Lf", "Basin_Vf", "Sewer_Ls", "Sewer_Ss", "Sewer_Zu", "Sewer_N", "Sewer_Kb", "Sewer_Km", "Sewer_Type", "Sewer_Rise", "Sewer_Span", "Sewer_ElevType"}

    ' Compares the named settings and, element by element matched on manhole number, the named
    ' inputs and the downstream (parent) manhole.
    Private Shared Sub AssertSame(ByVal expected As QUALEZASystem, ByVal found As QUALEZASystem, ByVal settings() As String, ByVal inputs() As String)
        For Each Setting As String In settings
            ' Both sides carry the setting's name so a failure shows which one differs; a property
            ' that reads Nothing would raise NullReferenceException at ToString.
            Assert.Equal(Setting & "=" & CallByName(expected, Setting, CallType.Get).ToString, Setting & "=" & CallByName(found, Setting, CallType.Get).ToString)
        Next
        Assert.Equal(expected.Elements.Count, found.Elements.Count)
        For Each e As QUALEZASystem.ManholeSewer In expected.Elements.Values
            ' Matched by manhole number, so the check holds whatever order or key the loader gives
            ' the elements.
            Dim f As QUALEZASystem.ManholeSewer = found.find_element(QUALEZASystem.ElementTypes.Manhole, e.ManholeNumber)
            Assert.NotNull(f)
            ' The legacy layouts keep only the outfall's ground elevation.
            For Each Input As String In If(e.SewerNumber = 0 AndAlso inputs Is LegacyInputs, {"Manhole_Zu"}, inputs)
                Assert.Equal("MH" & e.ManholeNumber & " " & Input & "=" & CallByName(e, Input, CallType.Get).ToString, "MH" & e.ManholeNumber & " " & Input & "=" & CallByName(f, Input, CallType.Get).ToString)
            Next
            ' A root must load as a root, and every other element must hang under the manhole with
            ' the same number.
            If e.Parent Is Nothing Then
                Assert.Null(f.Parent)
            Else
                Assert.Equal(CType(e.Parent, QUALEZASystem.ManholeSewer).ManholeNumber, CType(f.Parent, QUALEZASystem.ManholeSewer).ManholeNumber)
            End If
        Next
    End Sub

    ' The whole system as the BSD XML keeps it: QUALEZASystem.valEquals (settings, view, every
    ' element's key, numbers, points and inputs), the connections and the background images.
    Private Shared Sub AssertSameBSD(ByVal expected As QUALEZASystem, ByVal found As QUALEZASystem)
        ' valEquals returns Nothing when the systems agree, otherwise descriptions of the
        ' differences, joined by line feeds into the failure message.
        Dim Differences() As String = QUALEZASystem.valEquals(found, expected)
        Assert.True(Differences Is Nothing, If(Differences Is Nothing, "", String.Join(vbLf, Differences)))
        ' Empty name lists leave AssertSame checking only the element count, the manhole numbers
        ' and the parent links.
        AssertSame(expected, found, New String() {}, New String() {})
        Assert.Equal(expected.image_list.Count, found.image_list.Count)
        For Each e As tagged_image In expected.image_list.Values
            ' Images are matched by key, so each image's key must survive the save.
            Dim f As tagged_image = found.image_list.getImageFromKey(e.Key)
            Assert.NotNull(f)
            For Each Field As String In New String() {"filename", "Caption", "Cap_Loc", "Screen_X", "Screen_Y", "Screen_Width", "Screen_Height", "Enabled", "draw_grayscale", "Use_Custom_Ratio", "Aspect", "opacity"}
                Assert.Equal(Field & "=" & CallByName(e, Field, CallType.Get).ToString, Field & "=" & CallByName(f, Field, CallType.Get).ToString)
            Next
            ' Only whether a bitmap is present is compared, not its pixels.
            Assert.Equal(e.Image Is Nothing, f.Image Is Nothing)
        Next
    End Sub

    Private Shared Function TempFile(ByVal name As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath, "filetests_" & name)
    End Function

    <Fact>
    Public Sub BSDBinaryRoundTripKeepsNetworkAndItsBinaryBlocksKeepLegacyData()
        Dim sys As QUALEZASystem = BuildNetwork()
        ' 59 letters and a dash make 60 characters; the assertion after the save expects the saver
        ' to have cut the system's own Name to them.
        sys.Name = New String("n"c, 59) & "-cut after 60"
        Dim file As String = TempFile("binary.BSD")
        Using closer As New DialogCloser
            Assert.True(New BSDSaver().SaveFSASystem(file, sys))
            Assert.Equal(New String("n"c, 59) & "-", sys.Name)
            ' The first four bytes must read as the ASCII signature JMBF.
            Dim head(3) As Byte
            Using s As IO.FileStream = IO.File.OpenRead(file)
                s.Read(head, 0, 4)
            End Using
            Assert.Equal("JMBF", Text.Encoding.ASCII.GetString(head))

            Dim loaded As QUALEZASystem = CType(New BSDLoader().LoadFSASystem(file), QUALEZASystem)
            AssertSameBSD(sys, loaded)
            ' Open keeps the system it replaces in the undo buffer (frmVIS.SetSecondaryUndoState).
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(New IO.MemoryStream, loaded)

            ' Without the embedded XML the loader reads the GLBL, MNHL, SWRS, IPOS and CRIV blocks.
            QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadFSAP) = False
            ' ManageSaveOpts is shared state, so Finally restores LoadFSAP even when the
            ' comparison fails, and later tests load with it again.
            Try
                AssertSame(sys, CType(New BSDLoader().LoadFSASystem(file), QUALEZASystem), LegacySettings, LegacyInputs)
            Finally
                QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadFSAP) = True
            End Try
            ' A valid system must save and load without any dialog.
            Assert.Empty(closer.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub BSDXmlOnlyRoundTripKeepsNetworkAndShowsErrorsOfIncompleteSystem()
        Dim sys As QUALEZASystem = BuildNetwork()
        Dim file As String = TempFile("xml.BSD")
        Using closer As New DialogCloser
            ' UsesXML makes the saver write the XML-only form; Finally turns it off again because
            ' the option outlives the test.
            QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.UsesXML) = True
            Try
                Assert.True(New BSDSaver().SaveFSASystem(file, sys))
            Finally
                QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.UsesXML) = False
            End Try
            Assert.Empty(closer.Texts)
            AssertSameBSD(sys, CType(New BSDLoader().LoadFSASystem(file), QUALEZASystem))
            Assert.Empty(closer.Texts)

            ' A system with an error (no rainfall depth yet) is kept in the XML form too, and both
            ' the save and the load list the error in dlgValidatorResults.
            sys.IForm_P1 = "0"
            Assert.True(New BSDSaver().SaveFSASystem(file, sys))
            ' The save shows exactly one dialog, the validator results, carrying both the notice
            ' and the error.
            Assert.Single(closer.Texts)
            Assert.Contains("Because your system is incomplete", closer.Texts(0))
            Assert.Contains("One hour rainfall depth must be greater than 0!", closer.Texts(0))
            Dim loaded As QUALEZASystem = CType(New BSDLoader().LoadFSASystem(file), QUALEZASystem)
            ' The load adds a second dialog, yet still returns the system, and the comparison
            ' below shows the zero depth came back unchanged.
            Assert.Equal(2, closer.Texts.Count)
            Assert.Contains("errors you need to correct before you run the model", closer.Texts(1))
            Assert.Contains("One hour rainfall depth must be greater than 0!", closer.Texts(1))
            AssertSameBSD(sys, loaded)
        End Using
    End Sub

    <Fact>
    Public Sub DATRoundTripKeepsNumberingConnectionsInputsAndSettings()
        Dim sys As QUALEZASystem = BuildNetwork()
        Dim file As String = TempFile("legacy.dat")
        Using closer As New DialogCloser
            Assert.True(New QUALEZASaver().SaveFSASystem(file, sys))
            ' LoadFSASystem returns an FSASystem, hence the CType.
            Dim loaded As QUALEZASystem = CType(New QUALEZALoader().LoadFSASystem(file), QUALEZASystem)
            Assert.NotNull(loaded)
            AssertSame(sys, loaded, LegacySettings, LegacyInputs)
            ' Both the saver and the loader show the validation results, which end in the notice.
            Assert.Equal(2, closer.Texts.Count)
            Assert.Contains("Validation Complete!", closer.Texts(0))
            Assert.Contains("Validation Complete!", closer.Texts(1))
        End Using
    End Sub

    <Fact>
    Public Sub DamagedOrForeignFilesAreRefusedWithAMessage()
        Dim sys As QUALEZASystem = BuildNetwork()
        Dim foreign As String = TempFile("foreign.BSD")
        IO.File.WriteAllText(foreign, "just some text")
        Dim cut As String = TempFile("cut.BSD")
        Dim dat As String = TempFile("cut.dat")
        Using closer As New DialogCloser
            Assert.True(New BSDSaver().SaveFSASystem(cut, sys))
            Dim bytes() As Byte = IO.File.ReadAllBytes(cut)
            ' Integer division keeps the first half: a file of 1001 bytes keeps 500.
            IO.File.WriteAllBytes(cut, bytes.Take(bytes.Length \ 2).ToArray)
            Assert.True(New QUALEZASaver().SaveFSASystem(dat, sys))
            Dim lines() As String = IO.File.ReadAllLines(dat)
            ' The DAT copy loses its last two lines; both damaged files come from real saves, so
            ' only the damage differs.
            IO.File.WriteAllLines(dat, lines.Take(lines.Length - 2).ToArray)
            ' The two saves above may have shown dialogs; clearing leaves only what the loads
            ' produce.
            closer.Texts.Clear()

            Assert.Null(New BSDLoader().LoadFSASystem(foreign))
            ' Texts are trimmed because the control walk ends each line with a line break.
            Assert.Equal({"Invalid File Format!"}, closer.Texts.Select(Function(t) t.Trim).ToArray)
            closer.Texts.Clear()

            Assert.Null(New BSDLoader().LoadFSASystem(cut))
            ' A cut file gives two dialogs in order: the length message, then the format message.
            Assert.Equal(2, closer.Texts.Count)
            Assert.StartsWith("Invalid File Length", closer.Texts(0))
            Assert.Equal("Invalid File Format!", closer.Texts(1).Trim)
            closer.Texts.Clear()

            Assert.Null(New QUALEZALoader().LoadFSASystem(dat))
            ' For the truncated DAT only the Nothing result and a single message are checked, not
            ' its wording.
            Assert.Single(closer.Texts)
        End Using
    End Sub

End Class
