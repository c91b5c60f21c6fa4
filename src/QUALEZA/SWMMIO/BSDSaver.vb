' Saves a QUALEZASystem model to a file, either as a binary file made of tagged blocks or as a
' standalone XML document. SaveFSASystem validates the model first and then chooses a path. Any
' error-priority finding, or the UsesXML save option, sends the model to Partial_Save, which
' writes XML only. Otherwise Full_Save writes a header followed by GLBL, MNHL, SWRS, optional
' IPOS, CRIV and optional UXML blocks. Each block is opened by startBlock with a zero length
' placeholder and closed by endBlock, which patches in the real length; the shared index array
' carries the block start between these calls, so blocks must be written strictly one after
' another.
Option Strict On

Imports System.Xml
Imports System.IO
Imports TELRORIA
Imports Serial_Collections

Namespace SWMMIO
Public Class BSDSaver
    Inherits TELRORIA.SWMMIO.Saver

    Public Const VERSION As String = "2.1.1.4"

    ''' <summary>
    ''' Set by WriteIconPosBSD from the parent connect point of sewer 0. As fields they keep their
    ''' values between calls, so a system with no sewer 0 is written with whatever offsets a
    ''' previous save left here.
    ''' </summary>
    Protected X_offset As Double
    Protected Y_offset As Double
    ''' <summary>
    ''' Slot 0 holds the file offset where the current block starts, slot 1 the offset where the
    ''' last closed block ended, and slot 2 that block's length. startBlock, endBlock and Full_Save
    ''' all share these slots.
    ''' </summary>
    Private index(3) As Integer

#Region "Metadata"
    Public Overrides ReadOnly Property About() As String
        Get
            Return "A saver for saving BSD files for use in either QualeZa 2009 or NeoQUALEZA. The QUALEZA BSD format was originally devised by Alex Sample for NeoQualeZa. Written by " & _
                "Jordan Placeholder with the assistance of Alex Sample"
        End Get
    End Property

    Public Overrides Function CanSaveType(ByVal TargetType As System.Type) As Boolean
        ' Any QUALEZASystem or type derived from it can be saved.
        If GetType(QUALEZASystem).IsAssignableFrom(TargetType) Then Return True
        Return False
    End Function

    Public Overrides ReadOnly Property FileExtension() As String
        Get
            Return "BSD"
        End Get
    End Property

    Public Overrides ReadOnly Property Filter() As String
        Get
            Return "*.BSD QUALEZA File|*.BSD;*.bsd"
        End Get
    End Property

    Public Overrides ReadOnly Property FriendlyName() As String
        Get
            Return "QUALEZA BSD Saver"
        End Get
    End Property

    Public Overrides ReadOnly Property Functionality() As Integer
        Get
            Return 90
        End Get
    End Property

    Public Overrides ReadOnly Property RequiredModuleInterfaceVersion() As Integer
        Get
            Return 2
        End Get
    End Property
#End Region

    ''' <summary>
    ''' DirectCast throws InvalidCastException unless TargetSystem is a QUALEZASystem, matching what
    ''' CanSaveType accepts. The result is the value returned by whichever save path runs, or False
    ''' when the XML path throws.
    ''' </summary>
    Public Overrides Function SaveFSASystem(ByVal FileName As String, ByVal TargetSystem As TELRORIA.FSASystem) As Boolean
        Dim tmpQualeZaSystem As QUALEZASystem = DirectCast(TargetSystem, QUALEZASystem)
        Dim tmpValidator As New QUALEZA.Validator.QUALEZAValidator
        Dim saved As Boolean = False
        Dim flag_nonsaveable As Boolean = False
        Dim SaveFile As System.IO.FileStream = Nothing
        Dim Warnings As dlgValidatorResults
        Dim error_info As TELRORIA.Validator.ValidationError
        Dim Warns() As TELRORIA.Validator.ValidationError
        ' With the verbose-validation option off, the validator is told to reduce its output.
        tmpValidator.reduce_output = Not QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.VerboseValidate)
        Warns = tmpValidator.Validate(tmpQualeZaSystem)
        If Warns IsNot Nothing Then
            For Each error_info In Warns
                If error_info.Priority = TELRORIA.Validator.ValidationError.PriorityLevels.Error Then flag_nonsaveable = True
            Next
        End If
        ' Or evaluates both operands. When errors exist, only XML is written, and the dialog
        ' listing the errors appears after the file has been closed.
        If flag_nonsaveable = True Or QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.UsesXML) Then
            Try
                SaveFile = New FileStream(FileName, FileMode.Create)
                SaveFile.Seek(0L, SeekOrigin.Begin)
                saved = Partial_Save(SaveFile, tmpQualeZaSystem)
                SaveFile.Close()
                SaveFile.Dispose()
                SaveFile = Nothing
            Catch ex As Exception
                ' On failure the stream is released, the message is shown and False is returned,
                ' so no error dialog appears.
                If SaveFile IsNot Nothing Then SaveFile.Close() : SaveFile.Dispose() : SaveFile = Nothing
                MsgBox(ex.Message)
                Return False
            End Try
            If flag_nonsaveable Then
                Warnings = New dlgValidatorResults
                Warnings.import(Warns)
                Warnings.setPrompt("Because your system is incomplete, it has been stored in a format that cannot be opened in older versions of QUALEZA. The following is a list of errors you need to correct.")
                Warnings.ShowDialog()
                Warnings.Dispose()
            End If
        Else
            ' This path has no Try here because Full_Save catches its own errors and returns
            ' False. A failure while opening the FileStream still propagates to the caller.
            ' Closing a stream that Full_Save already closed does not throw.
            SaveFile = New FileStream(FileName, FileMode.Create)
            SaveFile.Seek(0L, SeekOrigin.Begin)
            saved = Full_Save(SaveFile, tmpQualeZaSystem)
            SaveFile.Close()
            SaveFile.Dispose()
            SaveFile = Nothing
        End If
        Return saved
    End Function

    ''' <summary>
    ''' Writes the 4-character tag, which is 4 bytes for these ASCII tags under BinaryWriter's
    ''' default UTF-8 encoding, then a 4-byte Int32 zero. That zero sits at block start + 4, which
    ''' is where endBlock later writes the length. index(0) must already hold the offset of the tag.
    ''' </summary>
    Private Sub startBlock(ByRef save_file_writer As BinaryWriter, ByRef chars() As Char)
        save_file_writer.Write(chars)
        save_file_writer.Write(0I)
    End Sub

    ''' <summary>
    ''' The length covers the whole block, including its 8-byte tag and length header. Example: a
    ''' block starting at 12 and ending at 112 gets 100 written at offset 16, after which the writer
    ''' returns to 112.
    ''' </summary>
    Private Sub endBlock(ByRef save_file_writer As BinaryWriter)
        index(1) = CInt(save_file_writer.Seek(0I, SeekOrigin.Current)) ' End of current block
        index(2) = index(1) - index(0) ' length of block
        save_file_writer.Seek(index(0) + 4I, SeekOrigin.Begin)
        save_file_writer.Write(index(2))
        save_file_writer.Seek(index(1), SeekOrigin.Begin) ' Go back to end of block
        ' Chaining the start this way means no other bytes may be written between endBlock and the
        ' next startBlock.
        index(0) = index(1) ' set beginning of next block to end of previous block
    End Sub

    ''' <summary>
    ''' Writes the GLBL record in a fixed field order with no field tags, so a reader must consume
    ''' the fields in exactly this order.
    ''' </summary>
    Private Sub writeSystemBSD(ByRef save_file_writer As BinaryWriter, ByRef tmpQualeZaSystem As QUALEZASystem)
        Dim string_length As Int16 = 0I
        Dim string_value As Char = " "c

        ' The result keeps the first 60 chars. The system's Name is changed in place, not only in
        ' the file.
        If tmpQualeZaSystem.Name.Length > 60 Then tmpQualeZaSystem.Name = tmpQualeZaSystem.Name.Remove(60)
        ' The Int16 prefix holds the character count, which is at most 60 after the trim above.
        string_length = CShort(tmpQualeZaSystem.Name.Length)
        save_file_writer.Write(string_length)
        save_file_writer.Write(tmpQualeZaSystem.Name.ToCharArray)

        If tmpQualeZaSystem.Description.Length > 60 Then tmpQualeZaSystem.Description = tmpQualeZaSystem.Description.Remove(60)
        string_length = CShort(tmpQualeZaSystem.Description.Length)
        save_file_writer.Write(string_length)
        save_file_writer.Write(tmpQualeZaSystem.Description.ToCharArray)

        save_file_writer.Write(tmpQualeZaSystem.MinBuriedFt.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.Dmin.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.Vmax.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.Vmin.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.exInfo_Wmin.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.exInfo_Ss.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.Kd.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.Lmax_r.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.Lmax_u.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.Cu.as_single(Single.MinValue, Single.MaxValue))
        ' Stored as a single 'Y' or 'N' character.
        If tmpQualeZaSystem.ZENDELIXTc = QUALEZASystem.YesNo.Yes Then
            string_value = "Y"c
        Else
            string_value = "N"c
        End If
        save_file_writer.Write(string_value)
        If tmpQualeZaSystem.IType = UDSMathStructures.IntensityMethod.Table Then
            string_length = 2I
        Else
            string_length = 1I
        End If
        save_file_writer.Write(string_length) '1 =formula, 2 = table
        ' Both the formula parameters and all seven table values are written whatever IType is, so
        ' the record keeps the same layout for either method.
        save_file_writer.Write(tmpQualeZaSystem.retPd.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.IForm_P1.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.IForm_A.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.IForm_B.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.IForm_C.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.ITable_005.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.ITable_010.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.ITable_020.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.ITable_030.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.ITable_040.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.ITable_060.as_single(Single.MinValue, Single.MaxValue))
        save_file_writer.Write(tmpQualeZaSystem.ITable_120.as_single(Single.MinValue, Single.MaxValue))
    End Sub

    ''' <summary>
    ''' Writes the IPOS payload in three parts: one entry per manhole, one entry for the zero sewer,
    ''' then one entry per other sewer. Each entry is a number followed by Y and then X as Int16.
    ''' The numbers are Y first, then X.
    ''' </summary>
    Private Sub WriteIconPosBSD(ByRef save_file_writer As BinaryWriter, ByRef tmpQualeZaSystem As QUALEZASystem)
        Dim temp_element As FSAGUIElement
        Dim Iconpos As Int16 = 0I
        Dim flag_foundzerosewer As Boolean = False

        ' Every icon position below is relative to the parent connect point of sewer 0. Without
        ' a sewer 0 no offset is taken, and the branch further down stands in for its entry.
        temp_element = tmpQualeZaSystem.find_element(QUALEZASystem.ElementTypes.Sewer, 0)
        If temp_element IsNot Nothing Then
            X_offset = DirectCast(temp_element, IFSAGUITwinPointObject).ParentConnectPoint.X
            Y_offset = DirectCast(temp_element, IFSAGUITwinPointObject).ParentConnectPoint.Y
        End If

        For Each temp_element In tmpQualeZaSystem.Elements.Values
            ' This matches when the element's runtime type is ManholeSewer or derives from it.
            If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(temp_element.GetType) Then
                save_file_writer.Write(DirectCast(temp_element, QUALEZASystem.ManholeSewer).ManholeNumber)

                ' Manholes sit at their child connect point, shifted by the offset. Example:
                ' offset (100, 50) and child point (160, 80) give Y = 30 and X = 60. CShort rounds
                ' the value and throws OverflowException outside the Int16 range.
                Iconpos = CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ChildConnectPoint.Y - Y_offset)
                save_file_writer.Write(Iconpos)
                Iconpos = CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ChildConnectPoint.X - X_offset)
                save_file_writer.Write(Iconpos)
            End If
        Next

        ' When sewer 0 exists, its parent point minus itself always gives (0, 0).
        temp_element = tmpQualeZaSystem.find_element(QUALEZASystem.ElementTypes.Sewer, 0)
        If Not temp_element Is Nothing Then
            save_file_writer.Write(DirectCast(temp_element, QUALEZASystem.ManholeSewer).SewerNumber)
            Iconpos = CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ParentConnectPoint.Y - Y_offset)
            save_file_writer.Write(Iconpos)
            Iconpos = CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ParentConnectPoint.X - X_offset)
            save_file_writer.Write(Iconpos)
        Else
            ' Fallback: the first element with no Parent supplies the entry. Only Y and X are
            ' written, with no sewer number in front. If no such element exists, the exception is
            ' caught by Full_Save, which shows the message and returns False.
            For Each temp_element In tmpQualeZaSystem.Elements.Values
                If DirectCast(temp_element, IFSAGUIChild).Parent Is Nothing Then
                    Iconpos += CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ParentConnectPoint.Y + Y_offset)
                    save_file_writer.Write(Iconpos)
                    Iconpos = CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ParentConnectPoint.X + X_offset)
                    save_file_writer.Write(Iconpos)
                    flag_foundzerosewer = True
                    Exit For
                End If
            Next
            If Not flag_foundzerosewer Then Throw New Exception("Could not Find Zero Sewer!")
        End If

        ' Every other sewer is placed at the midpoint of its parent and child points, with no
        ' offset applied. Example: Y values 10 and 31 sum to 41, and CShort(20.5) rounds to the
        ' even value 20. The Int16 sum itself overflows past 32767.
        For Each temp_element In tmpQualeZaSystem.Elements.Values
            If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(temp_element.GetType) Then
                If DirectCast(temp_element, QUALEZASystem.ManholeSewer).SewerNumber <> 0 Then
                    save_file_writer.Write(DirectCast(temp_element, QUALEZASystem.ManholeSewer).SewerNumber)
                    Iconpos = CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ParentConnectPoint.Y)
                    Iconpos += CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ChildConnectPoint.Y)
                    Iconpos = CShort(Iconpos / 2)
                    save_file_writer.Write(Iconpos)
                    Iconpos = CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ParentConnectPoint.X)
                    Iconpos += CShort(DirectCast(temp_element, IFSAGUITwinPointObject).ChildConnectPoint.X)
                    Iconpos = CShort(Iconpos / 2)
                    save_file_writer.Write(Iconpos)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the binary file and returns True only when every block was written and the final
    ''' length check passed. Errors are reported with a message box and give False.
    ''' </summary>
    Public Function Full_Save(ByRef saveFileStream As FileStream, ByRef tmpQUALEZASystem As QUALEZASystem) As Boolean
        Dim save_file_writer As BinaryWriter = Nothing 'The writer for the output file.
        Dim object_lengths(2) As Integer 'The length of the current data structure for writing the structure length.
        Dim chars(3) As Char 'Used to contain characters for output to the file.
        Dim m As Boolean
        Dim temp_byte As Byte
        Dim Icon_Code As Char
        Dim temp_element As FSAGUIElement ' used to hold the element object

        Try

            temp_byte = 0
            Icon_Code = " "c
            m = False

            save_file_writer = New BinaryWriter(saveFileStream)
            ' Seeking to the beginning returns 0, so object_lengths(0) marks the file start.
            object_lengths(0) = CShort(save_file_writer.Seek(0I, SeekOrigin.Begin))

            chars = "JMBF".ToCharArray
            save_file_writer.Write(chars)
            chars = "NUDS".ToCharArray
            save_file_writer.Write(chars)
            save_file_writer.Write(0I)
            ' After the two 4-byte tags and the 4-byte total-length placeholder at offset 8, the
            ' first block begins at offset 12.
            index(0) = CShort(save_file_writer.Seek(0I, SeekOrigin.Current))

            chars = "GLBL".ToCharArray
            startBlock(save_file_writer, chars) ' Global data block
            writeSystemBSD(save_file_writer, tmpQUALEZASystem)
            endBlock(save_file_writer)

            chars = "MNHL".ToCharArray
            startBlock(save_file_writer, chars) 'ManholeList
            ' The Int16 count comes before the entries, so a reader depends on it matching the
            ' number of entries ManholeToBSD writes. A False result from any element aborts the
            ' whole save.
            save_file_writer.Write(CShort(tmpQUALEZASystem.Manholes))
            For Each temp_element In tmpQUALEZASystem.Elements.Values
                If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(temp_element.GetType) Then
                    If Not DirectCast(temp_element, QUALEZASystem.ManholeSewer).ManholeToBSD(save_file_writer) Then Throw New Exception("Error Saving Manhole")
                End If
            Next
            endBlock(save_file_writer)

            chars = "SWRS".ToCharArray
            startBlock(save_file_writer, chars)
            save_file_writer.Write(CShort(tmpQUALEZASystem.Sewers))
            For Each temp_element In tmpQUALEZASystem.Elements.Values
                If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(temp_element.GetType) Then
                    If Not DirectCast(temp_element, QUALEZASystem.ManholeSewer).SewerToBSD(save_file_writer) Then
                        Throw New Exception("Error Saving Sewer")
                    End If
                End If
            Next

            endBlock(save_file_writer)

            ' The IPOS block is present only when the SaveFSAP option is set, so a reader has to
            ' go by the block tags rather than by fixed positions.
            If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveFSAP) Then
                chars = "IPOS".ToCharArray
                startBlock(save_file_writer, chars) 'icon postion block
                save_file_writer.Write(CShort(tmpQUALEZASystem.Manholes))
                save_file_writer.Write(CShort(tmpQUALEZASystem.Sewers))
                WriteIconPosBSD(save_file_writer, tmpQUALEZASystem)
                endBlock(save_file_writer)
            End If

            chars = "CRIV".ToCharArray
            startBlock(save_file_writer, chars) 'Criv_status_block
            ' Sewers is written here without CShort, so its width follows the property's own type,
            ' unlike the Int16 counts in MNHL and SWRS.
            save_file_writer.Write(tmpQUALEZASystem.Sewers)
            For Each temp_element In tmpQUALEZASystem.Elements.Values
                If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(temp_element.GetType) Then
                    If DirectCast(temp_element, QUALEZASystem.ManholeSewer).SewerNumber <> 0 Then
                        save_file_writer.Write(DirectCast(temp_element, QUALEZASystem.ManholeSewer).SewerNumber)
                        ' Each non-zero sewer gets its number, then the same byte written twice:
                        ' 255 for the Invert elevation datum and 0 otherwise. Sewer 0 has no
                        ' entry.
                        If DirectCast(temp_element, QUALEZASystem.ManholeSewer).Sewer_ElevType = QUALEZASystem.ManholeSewer.ElevDatum.Invert Then
                            temp_byte = 255I
                        Else
                            temp_byte = 0I
                        End If
                        save_file_writer.Write(temp_byte)
                        save_file_writer.Write(temp_byte)
                    End If
                End If
            Next

            endBlock(save_file_writer)

            ' Unless the required-only option is set, the full XML document from Partial_Save is
            ' embedded inside the UXML block, written directly into the same stream after the
            ' block header.
            If Not QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveReqdOnly) Then
                index(0) = index(1)
                chars = "UXML".ToCharArray
                startBlock(save_file_writer, chars) 'XML based information block
                Partial_Save(saveFileStream, tmpQUALEZASystem)
                endBlock(save_file_writer)
            End If

            ' The stored total excludes 4 bytes. Example: a 500-byte file stores 496 at offset 8,
            ' and the check below then requires 500 = 496 + 4.
            object_lengths(1) = CInt(save_file_writer.BaseStream.Position)
            object_lengths(2) = object_lengths(1) - object_lengths(0) - 4I
            save_file_writer.Seek(object_lengths(0) + 8I, SeekOrigin.Begin)
            save_file_writer.Write(object_lengths(2))
            save_file_writer.Seek(object_lengths(1), SeekOrigin.Begin)
            ' A mismatch means a block length or header placeholder was not written where
            ' expected, and the save is reported as failed.
            If saveFileStream.Length <> object_lengths(2) + 4I Then Throw New Exception("Calculated and Actual File Lengths Don't Match!")

        Catch ex As Exception
            ' Each cleanup step has its own Try so that a failing Flush does not stop the closes.
            ' Clearing the writer keeps Finally from closing it again, and Finally still runs
            ' after the Return below.
            Try
                save_file_writer.Flush()
            Catch
            End Try
            Try
                save_file_writer.Close()
            Catch
            End Try
            Try
                saveFileStream.Close()
            Catch
            End Try
            save_file_writer = Nothing
            MsgBox(ex.Message)
            Return False
        Finally

            ' On success, the writer and the stream are both closed here before True is returned.
            If save_file_writer IsNot Nothing Then
                save_file_writer.Flush()
                save_file_writer.Close()
                saveFileStream.Close()
            End If

        End Try

        Return True
    End Function

#Region "Partial Save"

    ''' <summary>
    ''' Builds the whole XML document in memory, then saves it to fileIO in a single call. Optional
    ''' sections depend on the save options. Exceptions are not caught here and propagate to the
    ''' caller. When the method returns, it always returns True.
    ''' </summary>
    Public Function Partial_Save(ByRef fileIO As System.IO.FileStream, ByVal tmpQUALEZASystem As QUALEZASystem) As Boolean
        Dim xtDom As New Xml.XmlDocument
        Dim xmlQUALEZAElement As XmlElement
        Dim xmlChildElement As XmlElement
        Dim temp_element As TELRORIA.FSAGUIElement
        Dim temp_element_man_sew As QUALEZASystem.ManholeSewer
        Dim temp_image As tagged_image
        Dim temp_profile As QUALEZASystem.Profile
        xmlQUALEZAElement = xtDom.CreateElement("QUALEZA_SYSTEM")
        xmlQUALEZAElement.SetAttribute("VERSION", VERSION)
        xmlQUALEZAElement.SetAttribute("NAME", tmpQUALEZASystem.Name)
        xmlQUALEZAElement.SetAttribute("DESCRIPTION", tmpQUALEZASystem.Description)
        ' Display state (background colour, zoom and pan) is included only when the SaveGDSP
        ' option is set.
        If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveGDSP) Then
            xmlQUALEZAElement.SetAttribute("BG_COLOR", tmpQUALEZASystem.BackgroundColor.ToArgb.ToString)
            xmlQUALEZAElement.SetAttribute("ZOOM", tmpQUALEZASystem.ScaleMultiplier.ToString)
            xmlQUALEZAElement.SetAttribute("PAN_X", tmpQUALEZASystem.PanFactor.X.ToString)
            xmlQUALEZAElement.SetAttribute("PAN_Y", tmpQUALEZASystem.PanFactor.Y.ToString)
        End If

        saveDesignConstraints(tmpQUALEZASystem, xmlQUALEZAElement)
        saveRainfallData(tmpQUALEZASystem, xmlQUALEZAElement)

        ' Every element is cast to ManholeSewer, so an element of any other type throws
        ' InvalidCastException. The ELEMENTS node is added only when there is at least one
        ' element.
        If tmpQUALEZASystem.Elements.count > 0 Then
            xmlChildElement = xtDom.CreateElement("ELEMENTS")
            For Each temp_element In tmpQUALEZASystem.Elements.Values
                temp_element_man_sew = DirectCast(temp_element, QUALEZASystem.ManholeSewer)
                QUALEZASystem.ManholeSewer.ElementToXml(temp_element_man_sew, xmlChildElement)
            Next
            xmlQUALEZAElement.AppendChild(xmlChildElement)
        End If

        ' And evaluates both operands, but the null test still guards because the option check
        ' does not touch image_list. An empty list produces no IMAGES node.
        If Not tmpQUALEZASystem.image_list Is Nothing And QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveIMGL) Then
            If tmpQUALEZASystem.image_list.Count > 0 Then
                xmlChildElement = xtDom.CreateElement("IMAGES")
                For Each temp_image In tmpQUALEZASystem.image_list.Values
                    saveImage(temp_image, xmlChildElement)
                Next
                xmlQUALEZAElement.AppendChild(xmlChildElement)
            End If
        End If

        ' As with images: PROFILES is added only when data exists, the list is non-empty and
        ' SavePROF is set.
        If Not tmpQUALEZASystem.Profile_Data Is Nothing And QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SavePROF) Then
            If tmpQUALEZASystem.Profile_Data.count > 0 Then
                xmlChildElement = xtDom.CreateElement("PROFILES")
                For Each temp_profile In tmpQUALEZASystem.Profile_Data.Values
                    QUALEZASystem.Profile.SaveToXml(xmlChildElement, temp_profile)
                Next
                xmlQUALEZAElement.AppendChild(xmlChildElement)
            End If
        End If

        xtDom.AppendChild(xmlQUALEZAElement)
        ' XmlDocument.Save writes at the stream's current position. Inside Full_Save that position
        ' is just after the UXML block header.
        xtDom.Save(fileIO)

        Return True
    End Function

    ''' <summary>
    ''' Writes the CONSTRAINTS element. It adds TAILWATER from HGL_o, which the binary GLBL record
    ''' does not carry. AUTOCOMMIT is always "FALSE", and DENVER_SPECS uses the uppercase strings
    ''' "TRUE" and "FALSE".
    ''' </summary>
    Public Function saveDesignConstraints(ByRef tmpQualeZaSystem As QUALEZASystem, _
                                          ByRef xmlParentElement As Xml.XmlElement) As Boolean
        Dim xmlConstraintElement As XmlElement
        xmlConstraintElement = xmlParentElement.OwnerDocument.CreateElement("CONSTRAINTS")
        xmlConstraintElement.SetAttribute("BURIED_DEPTH", tmpQualeZaSystem.MinBuriedFt)
        xmlConstraintElement.SetAttribute("DEPTH_2_SIZE", tmpQualeZaSystem.Kd)
        xmlConstraintElement.SetAttribute("MAX_VELOCITY", tmpQualeZaSystem.Vmax)
        xmlConstraintElement.SetAttribute("MIN_PIPE", tmpQualeZaSystem.Dmin)
        xmlConstraintElement.SetAttribute("MIN_TRENCH", tmpQualeZaSystem.exInfo_Wmin)
        xmlConstraintElement.SetAttribute("MIN_VELOCITY", tmpQualeZaSystem.Vmin)
        xmlConstraintElement.SetAttribute("RURAL_DIST", tmpQualeZaSystem.Lmax_r)
        xmlConstraintElement.SetAttribute("TRENCH_SLOPE", tmpQualeZaSystem.exInfo_Ss)
        xmlConstraintElement.SetAttribute("URBAN_DIST", tmpQualeZaSystem.Lmax_u)
        xmlConstraintElement.SetAttribute("URBAN_COEFF", tmpQualeZaSystem.Cu)
        If tmpQualeZaSystem.ZENDELIXTc = QUALEZASystem.YesNo.Yes Then
            xmlConstraintElement.SetAttribute("DENVER_SPECS", "TRUE")
        Else
            xmlConstraintElement.SetAttribute("DENVER_SPECS", "FALSE")
        End If
        xmlConstraintElement.SetAttribute("TAILWATER", tmpQualeZaSystem.HGL_o)
        xmlConstraintElement.SetAttribute("AUTOCOMMIT", "FALSE")
        xmlParentElement.AppendChild(xmlConstraintElement)
        Return True
    End Function

    ''' <summary>
    ''' RAINFALL and RAIN_TABLE are both written whatever the intensity method is. RAIN_TYPE holds
    ''' the enum member name given by ToString, whereas the binary form stores 1 or 2.
    ''' </summary>
    Public Function saveRainfallData(ByRef tmpQualeZaSystem As QUALEZASystem, _
                                      ByRef xmlParentElement As Xml.XmlElement) As Boolean
        Dim xmlRainEmpirical As XmlElement
        xmlRainEmpirical = xmlParentElement.OwnerDocument.CreateElement("RAINFALL")
        xmlRainEmpirical.SetAttribute("RAIN_PERIOD", tmpQualeZaSystem.retPd)
        xmlRainEmpirical.SetAttribute("RAIN_TYPE", tmpQualeZaSystem.IType.ToString)
        xmlRainEmpirical.SetAttribute("RAIN_DEPTH", tmpQualeZaSystem.IForm_P1)
        xmlRainEmpirical.SetAttribute("EMPERICAL_A", tmpQualeZaSystem.IForm_A)
        xmlRainEmpirical.SetAttribute("EMPERICAL_B", tmpQualeZaSystem.IForm_B)
        xmlRainEmpirical.SetAttribute("EMPERICAL_C", tmpQualeZaSystem.IForm_C)
        xmlParentElement.AppendChild(xmlRainEmpirical)

        xmlRainEmpirical = xmlParentElement.OwnerDocument.CreateElement("RAIN_TABLE")
        xmlRainEmpirical.SetAttribute("RAIN_005", tmpQualeZaSystem.ITable_005)
        xmlRainEmpirical.SetAttribute("RAIN_010", tmpQualeZaSystem.ITable_010)
        xmlRainEmpirical.SetAttribute("RAIN_020", tmpQualeZaSystem.ITable_020)
        xmlRainEmpirical.SetAttribute("RAIN_030", tmpQualeZaSystem.ITable_030)
        xmlRainEmpirical.SetAttribute("RAIN_040", tmpQualeZaSystem.ITable_040)
        xmlRainEmpirical.SetAttribute("RAIN_060", tmpQualeZaSystem.ITable_060)
        xmlRainEmpirical.SetAttribute("RAIN_120", tmpQualeZaSystem.ITable_120)
        xmlParentElement.AppendChild(xmlRainEmpirical)
        Return True
    End Function

    ''' <summary>
    ''' ASPECT_RATIO appears only when a custom ratio is used. Boolean attributes are written
    ''' through ToString as "True" or "False", unlike the uppercase strings in CONSTRAINTS.
    ''' </summary>
    Public Function saveImage(ByRef tmpImage As tagged_image, _
                              ByRef xmlParentElement As Xml.XmlElement) As Boolean
        Dim xmlImgElement As XmlElement
        xmlImgElement = xmlParentElement.OwnerDocument.CreateElement("BG_IMAGE")
        xmlImgElement.SetAttribute("FILENAME", tmpImage.filename)
        xmlImgElement.SetAttribute("CAPTION", tmpImage.Caption)
        xmlImgElement.SetAttribute("LOC_X", tmpImage.Screen_X.ToString)
        xmlImgElement.SetAttribute("LOC_Y", tmpImage.Screen_Y.ToString)
        xmlImgElement.SetAttribute("SIZE_X", tmpImage.Screen_Width.ToString)
        xmlImgElement.SetAttribute("SIZE_Y", tmpImage.Screen_Height.ToString)
        xmlImgElement.SetAttribute("CAPTION_LOC", tmpImage.Cap_Loc.ToString)
        xmlImgElement.SetAttribute("ENABLED", tmpImage.Enabled.ToString)
        xmlImgElement.SetAttribute("GRAYSCALE", tmpImage.draw_grayscale.ToString)
        xmlImgElement.SetAttribute("USE_CUSTOM_ASPECT", tmpImage.Use_Custom_Ratio.ToString)
        If tmpImage.Use_Custom_Ratio Then xmlImgElement.SetAttribute("ASPECT_RATIO", tmpImage.Aspect.ToString)
        xmlImgElement.SetAttribute("LIGHTEN", tmpImage.use_lighten.ToString)
        xmlImgElement.SetAttribute("OPACITY", tmpImage.opacity.ToString)
        xmlParentElement.AppendChild(xmlImgElement)
        Return True
    End Function
#End Region


End Class
End Namespace
