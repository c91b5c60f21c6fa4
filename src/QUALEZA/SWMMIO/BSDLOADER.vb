' Loads a sewer network system from a .BSD file, which holds either tagged binary blocks or an XML
' document, and hands it to the host as an FSASystem. LoadFSASystem reads the first four
' characters and sends the file to full_load for the binary layout or to partial_load for XML.
' full_load first tries an embedded UXML block through partial_load, and reads the GLBL, MNHL,
' SWRS, IPOS and CRIV blocks only when UXML is absent, switched off or fails. Every binary block
' is found by find_block, which rescans from the start of the file through the JMBF/NUDS parent
' chain, so the block readers can run in any order and each starts at its own tag. Option switches
' in QUALEZA_Constants decide which optional parts are read and whether the finished system is
' validated.
Imports TELRORIA
Imports Serial_Collections
Imports System.IO
Imports System.Xml
Namespace SWMMIO
''' <summary>
''' QUALEZA BSD Save Loader:
''' Designed to load QUALEZASystem Objects from Binary Save Data (.BSD)
''' </summary>
''' <remarks></remarks>
Public Class BSDLoader
    Inherits TELRORIA.SWMMIO.Loader
    Public Const VERSION As String = "2.1.1.4"
    ''' <summary>
    ''' Margin in pixels that readIPOS adds when it shifts a layout whose bounds reach or cross
    ''' zero; yAdjust does the same for the vertical axis.
    ''' </summary>
    Public Const xAdjust As Short = 25S    'pixel
    Public Const yAdjust As Short = 25S    'pixel

    Public Overrides ReadOnly Property About() As String
        Get
            Return "A Binary Sewer Data loader for the QualeZa 2009 plugin. The QUALEZA BSD format was originally devised by Alex Rivera for NeoQualeZa. " & _
                   "Written by Sam Taylor with the assistance of Alex Rivera"
        End Get
    End Property

    ''' <summary>
    ''' Pairs this loader with the QUALEZASystem graph it builds and with BSDSaver as the type that
    ''' writes the same format.
    ''' </summary>
    Public Overrides ReadOnly Property AssociatedObjectGraph() As System.Type
        Get
            Return GetType(QUALEZASystem)
        End Get
    End Property
    Public Overrides ReadOnly Property AssociatedSaver() As System.Type
        Get
            Return GetType(BSDSaver)
        End Get
    End Property
    Public Overrides ReadOnly Property Filter() As String
        Get
            ' Uses the file dialog filter form: a description, a bar, then the wildcard pattern.
            Return "*.BSD NeoQUALEZA File|*.BSD"
        End Get
    End Property
    Public Overrides ReadOnly Property FriendlyName() As String
        Get
            Return "QUALEZA BSD Loader"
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

    Public Overrides Function LoadFSASystem(ByVal FileName As String) As TELRORIA.FSASystem
        ' Opened outside the Try, so a missing or locked file raises straight to the caller
        ' instead of producing the message box below.
        Dim saveInputStream As New FileStream(FileName, FileMode.Open, FileAccess.Read)
        Dim openFileReader As New BinaryReader(saveInputStream)
        Dim XMLBlockIdent() As Char
        Dim connection_dictionary As New Sewer_Connection.Sewer_Connection_Dictionary
        Dim tmpQUALEZASystem As QUALEZASystem = Nothing
        Dim has_errors As Boolean
        Try
            ' Only a file starting with "JMBF" (binary) or "<QUA" (the XML root element with
            ' nothing before it) is loaded; anything else leaves the system Nothing and is
            ' reported as an invalid format.
            XMLBlockIdent = openFileReader.ReadChars(4)
            ' Rewinds after the check so full_load can test the JMBF tag again and partial_load
            ' can parse the XML from its first byte.
            saveInputStream.Seek(0, SeekOrigin.Begin)
            'Legacy Full Load, loads from .BSD file structure. Each block is located using JMBF/NUDS as a parent reference.
            'elements are stitched together into a tmpQUALEZASystem using post-load elements (connect_network)
            If New String(XMLBlockIdent) = "JMBF" Then
                tmpQUALEZASystem = DirectCast(Me.full_load(openFileReader), QUALEZASystem)
                'Partial Load, primary method for loading systems as of 1/1/2010
                'Decentralized using XML.. Hooray for XPath!
            ElseIf New String(XMLBlockIdent) = "<QUA" Then
                tmpQUALEZASystem = DirectCast(Me.partial_load(saveInputStream), QUALEZASystem)
            End If
            If tmpQUALEZASystem Is Nothing Then
                ' Also reached when either loader returns Nothing, so a failed binary load shows
                ' its own message first and then this one.
                Throw New Exception("Invalid File Format!")
            Else
                ' The file is released before validation, so it is not held open while the modal
                ' results dialog is up.
                openFileReader.Close()
                saveInputStream.Close()
                If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.ValidateLoad) Then
                    Dim validator As New QUALEZA.Validator.QUALEZAValidator()
                    ' Verbose validation turns reduce_output off, and normal validation turns it
                    ' on.
                    validator.reduce_output = Not QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.VerboseValidate)
                    Dim results() As TELRORIA.Validator.ValidationError = validator.Validate(tmpQUALEZASystem)
                    has_errors = False
                    If results IsNot Nothing Then
                        For Each onError As TELRORIA.Validator.ValidationError In results
                            ' This parses as (Priority = Fatal) = True, so has_errors becomes True once
                            ' any result is Fatal; the dialog appears only then, listing every
                            ' result including non-fatal ones.
                            If onError.Priority = TELRORIA.Validator.ValidationError.PriorityLevels.Error = True AndAlso has_errors = False Then
                                has_errors = True
                            End If
                        Next
                        If has_errors Then
                            With New dlgValidatorResults
                                .import(results)
                                .setPrompt("The following is a list of errors you need to correct before you run the model.")
                                .ShowDialog()
                                .Dispose()
                            End With
                        End If
                    End If
                End If
                ' Cleared on the returned system whichever loader built it, after validation has
                ' seen it.
                tmpQUALEZASystem.is_loading = False
                Return tmpQUALEZASystem
            End If 'end of tmpQUALEZA = nothing case
        Catch ex As Exception
            ' Also runs when the failure came after the streams were already closed above, for
            ' example from the validator; closing a closed stream has no further effect.
            openFileReader.Close()
            saveInputStream.Close()
            MsgBox(ex.Message)
            Return Nothing
        End Try
    End Function

#Region "full BSD load (predecessor)"
    ''' <summary>
    ''' Errors inside are shown in a message box and become a Nothing result, never an exception to
    ''' the caller.
    ''' </summary>
    Public Function full_load(ByRef open_file_reader As BinaryReader) As FSASystem
        Dim XMLBlockIdent() As Char
        Dim datablock_name As String
        Dim xml_MM As Double = 0.0F
        Dim xml_PD As Double = 0.0F
        Dim connection_dictionary As New Sewer_Connection.Sewer_Connection_Dictionary
        Dim tmp_manhole_sewer As QUALEZASystem.ManholeSewer
        Dim tmp_memory_stream As MemoryStream = Nothing

        Dim block_length As Integer
        Dim xml_binary_repr() As Byte
        Dim tmp_QUALEZASystem As New QUALEZASystem

        Try
            XMLBlockIdent = open_file_reader.ReadChars(4)
            datablock_name = New String(XMLBlockIdent)
            If datablock_name <> "JMBF" Then
                Throw New Exception("JMBF File Header not found")
            End If
            XMLBlockIdent = open_file_reader.ReadChars(4)
            datablock_name = New String(XMLBlockIdent)
            If datablock_name <> "NUDS" Then
                Throw New Exception("NUDS File Header not found")
            End If
            ' The NUDS length must cover every byte after the leading JMBF tag: a 1000-byte file
            ' must store 996 here, or the load stops.
            block_length = open_file_reader.ReadInt32()
            block_length = block_length + 4
            If block_length <> open_file_reader.BaseStream.Length Then
                datablock_name = "Invalid File Length, found " & open_file_reader.BaseStream.Length.ToString & " expected " & block_length.ToString
                Throw New Exception(datablock_name)
            End If

            'Look for the UXML Block. For compatibility only. The newest save format utilizes the FSAP block.
            'UXML is proprietary to QUALEZA
            If find_block("UXML", open_file_reader, "JMBF/NUDS") And QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadFSAP) Then
                Try
                    ' find_block leaves the position on the UXML tag; skipping the tag lands on
                    ' the Int32 length, and the bytes after it are parsed by partial_load as a
                    ' standalone XML document.
                    open_file_reader.BaseStream.Position = open_file_reader.BaseStream.Position + 4
                    block_length = open_file_reader.ReadInt32()
                    xml_binary_repr = open_file_reader.ReadBytes(block_length)
                    tmp_memory_stream = New MemoryStream(xml_binary_repr)
                    tmp_QUALEZASystem = DirectCast(Me.partial_load(tmp_memory_stream), QUALEZASystem)
                    tmp_memory_stream.Close()
                    tmp_memory_stream.Dispose()
                    tmp_memory_stream = Nothing
                    ' A usable XML system returns at once. A Nothing result, or an exception such
                    ' as Boolean.Parse failing on a missing attribute, falls through to the binary
                    ' blocks below.
                    If tmp_QUALEZASystem IsNot Nothing Then
                        Return tmp_QUALEZASystem
                    End If
                Catch ex As Exception
                    If tmp_memory_stream IsNot Nothing Then
                        tmp_memory_stream.Close()
                        tmp_memory_stream.Dispose()
                        tmp_memory_stream = Nothing
                    End If
                End Try
            End If

            'GLBL:
            'Global Constraints and/or FSAObjects Variables: 
            'Name, Description, Minimum Buried Depth, Dmin, Vmax, Vmin, Wmin, 
            'Ss, Kd, Lmax(u), Lmax(r), CU, ZENDELIXTc, Itable, IForm_P1, PForm1, 
            'IForm_A, IForm_B, IForm_C, 
            tmp_QUALEZASystem = New QUALEZASystem
            tmp_QUALEZASystem.is_loading = True
            ' GLBL is required: readGLBL throws when the block is missing, and the Catch below
            ' reports it.
            readGLBL(open_file_reader, tmp_QUALEZASystem)

            'MNHL
            'Manhole Data: 
            'Name, Loc_x, Loc_y, FromTo, Offset, Mirco_Offset, HGL, Type, Population

            If find_block("MNHL", open_file_reader, "JMBF/NUDS") Then
                ' Skips the 4-byte tag and the 4-byte Int32 length to reach the Int16 count; every
                ' block reader here opens with the same 8-byte skip.
                open_file_reader.BaseStream.Position = open_file_reader.BaseStream.Position + 8
                ' The count is an Int16, so there are at most 32767 records; a zero count reads
                ' nothing and leaves an empty relationship table.
                block_length = open_file_reader.ReadInt16() 'expecting # of manholes here
                tmp_QUALEZASystem.manhole_connections = New system_relationship_data(block_length) 'manholes and sewers have a 1:1 relationship
                For i As Integer = 1 To block_length
                    ' Each call reads one manhole record from the current position, so records
                    ' must sit back to back; connection_dictionary is passed in and later handed
                    ' to AssembleConnectionNetwork.
                    tmp_manhole_sewer = QUALEZASystem.ManholeSewer.ManholeFromBSD(open_file_reader, connection_dictionary)
                    tmp_QUALEZASystem.Elements.AddElement(tmp_manhole_sewer)
                Next
            Else
                Throw New Exception("Manhole Data Block Not Found")
            End If
            tmp_manhole_sewer = Nothing

            'SWRS
            'Sewer Data:
            'Name, Type, from_mh, to_mh, Flag, Prev_Sewer, Next_Sewer, Aerial, Population, X1*, H, W, K, Roughness, Length, Ground Surface Loss, Height(Trench Depth Down from GS), Internal Length(after next MH), width
            If find_block("SWRS", open_file_reader, "JMBF/NUDS") Then
                open_file_reader.BaseStream.Position = open_file_reader.BaseStream.Position + 8
                block_length = open_file_reader.ReadInt16()
                For i As Integer = 1 To block_length
                    ' Sewer records go into the system directly instead of being returned, and no
                    ' seek happens between them, so they must follow one another with no gap.
                    QUALEZASystem.ManholeSewer.SewerFromBSD(open_file_reader, tmp_QUALEZASystem)
                Next
            Else
                Throw New Exception("Sewer Data Block Not Found")
            End If

            ' Runs only once every manhole and sewer is in the system, using the dictionary passed
            ' to ManholeFromBSD.
            tmp_QUALEZASystem.AssembleConnectionNetwork(connection_dictionary)
            ' Default positions are generated with GUIWillMaintainPositions off, and the flag is
            ' restored afterwards; readIPOS may then overwrite the connect points with saved ones.
            tmp_QUALEZASystem.GUIWillMaintainPositions = False
            tmp_QUALEZASystem.generate_graphics()
            tmp_QUALEZASystem.GUIWillMaintainPositions = True

            tmp_manhole_sewer = Nothing

            'IPOS
            'X Position, Y Position, Aerial X Position, Aerial Y Position
            If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveFSAP) Then
                readIPOS(open_file_reader, tmp_QUALEZASystem)
            End If
            ' CRIV is always read, and a sewer id it names that the system lacks stops the whole
            ' load through the Catch below.
            readCRIV(open_file_reader, tmp_QUALEZASystem)

            tmp_QUALEZASystem.is_loading = False
            Return tmp_QUALEZASystem
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Reads GLBL in a fixed field order: two length-prefixed strings, ten Singles, a Y/N char, an
    ''' Int16 intensity type, five Singles and seven table Singles, each stored on the system as
    ''' text.
    ''' </summary>
    Private Sub readGLBL(ByRef open_file_reader As BinaryReader, ByRef targetSystem As QUALEZASystem)
        If find_block("GLBL", open_file_reader, "JMBF/NUDS") Then
            open_file_reader.BaseStream.Position = open_file_reader.BaseStream.Position + 8
            ' The Int16 is a count of characters, not bytes; ReadChars decodes that many with the
            ' reader's encoding, so non-ASCII text takes more bytes than the count.
            Dim block_length As Integer = open_file_reader.ReadInt16
            Dim tmpChars() As Char = open_file_reader.ReadChars(block_length)
            Dim tmpString As String = New String(tmpChars)
            targetSystem.Name = tmpString

            block_length = open_file_reader.ReadInt16()
            tmpChars = open_file_reader.ReadChars(block_length)
            tmpString = New String(tmpChars)
            targetSystem.Description = tmpString

            Dim tmpFloat As Double = open_file_reader.ReadSingle()
            ' Each Single is widened to Double before ToString, so a stored 0.1 comes out as a
            ' longer decimal carrying the Single's rounding rather than as 0.1.
            targetSystem.MinBuriedFt = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle()
            targetSystem.Dmin = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle()
            targetSystem.Vmax = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle()
            targetSystem.Vmin = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle()
            targetSystem.exInfo_Wmin = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle()
            targetSystem.exInfo_Ss = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle()
            targetSystem.Kd = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle()
            ' The rural distance comes before the urban one in the file, so Lmax_r is read before
            ' Lmax_u.
            targetSystem.Lmax_r = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle()
            targetSystem.Lmax_u = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle()
            targetSystem.Cu = tmpFloat.ToString
            tmpChars = open_file_reader.ReadChars(1)
            ' Only a Y sets Yes; any other character means No.
            If tmpChars(0) = "Y" Then
                targetSystem.ZENDELIXTc = QUALEZASystem.YesNo.Yes
            Else
                targetSystem.ZENDELIXTc = QUALEZASystem.YesNo.No
            End If
            Dim itype As Integer = open_file_reader.ReadInt16()

            ' The value 1 selects the formula; every other value, including 0 or a negative,
            ' selects the table.
            If itype = 1 Then
                targetSystem.IType = UDSMathStructures.IntensityMethod.Formula
            Else
                targetSystem.IType = UDSMathStructures.IntensityMethod.Table
            End If
            tmpFloat = open_file_reader.ReadSingle() 'retPd
            targetSystem.retPd = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'IForm_P1
            targetSystem.IForm_P1 = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'IForm_A
            targetSystem.IForm_A = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'IForm_B
            targetSystem.IForm_B = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'IForm_C
            targetSystem.IForm_C = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'ITable_005
            targetSystem.ITable_005 = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'ITable_010
            targetSystem.ITable_010 = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'ITable_020
            targetSystem.ITable_020 = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'ITable_030
            targetSystem.ITable_030 = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'ITable_040
            targetSystem.ITable_040 = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'ITable_060
            targetSystem.ITable_060 = tmpFloat.ToString
            tmpFloat = open_file_reader.ReadSingle() 'ITable_120
            targetSystem.ITable_120 = tmpFloat.ToString
        Else
            Throw New Exception("Global Data Block Not Found")
        End If
    End Sub
    ''' <summary>
    ''' Reads saved screen positions: an Int16 manhole count, an Int16 sewer count, then 6-byte
    ''' records of id, y and x, with y stored before x.
    ''' </summary>
    Private Sub readIPOS(ByRef open_file_reader As BinaryReader, ByRef tmp_System As QUALEZASystem) 'IPOS
        Dim view_clip_rect As RectangleF = RectangleF.FromLTRB(Single.MaxValue, Single.MaxValue, Single.MinValue, Single.MinValue)
        Dim manhole_count As Integer
        Dim sewer_count As Integer
        Dim tmp_sewer As QUALEZASystem.ManholeSewer
        Dim block_length As Integer
        Dim tmp_point As PointF

        Dim tmp_x As Integer
        Dim tmp_y As Integer
        Dim tmp_id As Integer
        If find_block("IPOS", open_file_reader, "JMBF/NUDS") Then
            open_file_reader.BaseStream.Position = open_file_reader.BaseStream.Position + 8
            tmp_id = 0
            block_length = open_file_reader.ReadInt16()
            manhole_count = block_length
            block_length = open_file_reader.ReadInt16()
            sewer_count = block_length
            For i As Integer = 1 To manhole_count
                tmp_id = open_file_reader.ReadInt16()
                tmp_y = open_file_reader.ReadInt16()
                tmp_x = open_file_reader.ReadInt16()
                ' A manhole's point becomes its ChildConnectPoint and the ParentConnectPoint of
                ' each of its children, so the sewers hanging from it start where it sits; an
                ' unknown id is skipped, but its bytes are still consumed.
                tmp_sewer = tmp_System.find_element(QUALEZASystem.ElementTypes.Manhole, tmp_id)
                If tmp_sewer IsNot Nothing Then
                    tmp_point = New PointF(tmp_x, tmp_y)
                    DirectCast(tmp_sewer, IFSAGUITwinPointObject).ChildConnectPoint = tmp_point
                    For Each item As QUALEZASystem.ManholeSewer In tmp_sewer.Children.Values
                        item.ParentConnectPoint = tmp_point
                    Next
                End If
            Next
            ' Only the record with id 0 is applied, to sewer element 0, and the loop stops there;
            ' any sewer records after it in this block are not read.
            For i As Integer = 1 To sewer_count
                tmp_id = open_file_reader.ReadInt16
                tmp_y = open_file_reader.ReadInt16()
                tmp_x = open_file_reader.ReadInt16()
                'a single dud sewer can exist and it cannot be connected to anything else, 
                'additionally, it cannot be retrieved from tmpSystem.  We need to account for it
                'when connecting the children to the parent.
                If tmp_id = 0 Then
                    tmp_sewer = tmp_System.find_element(QUALEZASystem.ElementTypes.Sewer, 0)
                    If tmp_sewer IsNot Nothing Then
                        tmp_sewer.ParentConnectPoint = New PointF(tmp_x, tmp_y)
                    End If
                    Exit For
                End If
            Next
            'here's the fun bit, If we are taking the x,y points from the previous version, then we need to adjust them to 
            'not overlap the y axis.
            view_clip_rect = tmp_System.GetBounds(False)
            ' Nothing for a RectangleF is the all-zero default, so an all-zero bounds rectangle
            ' skips the shift.
            If view_clip_rect <> Nothing Then
                tmp_x = 0
                tmp_y = 0
                ' A Left of -40 gives a shift of 40 + 25 = 65, which puts the leftmost point at
                ' 25; a Left of 0 still shifts by 25, and a positive Left leaves x alone. Top
                ' works the same way for y.
                If view_clip_rect.Left <= 0 Then
                    tmp_x = CInt(-1 * view_clip_rect.Left) + xAdjust
                End If
                If view_clip_rect.Top <= 0 Then
                    tmp_y = CInt(-1 * view_clip_rect.Top) + yAdjust
                End If

                ' The same offset moves both connect points of every element, so the layout keeps
                ' its shape.
                For Each tmp_sewer In tmp_System.Elements.Values
                    tmp_point = tmp_sewer.ParentConnectPoint
                    tmp_point = New PointF(tmp_point.X + tmp_x, tmp_sewer.ParentConnectPoint.Y + tmp_y)
                    tmp_sewer.ParentConnectPoint = tmp_point
                    tmp_point = New PointF(tmp_sewer.ChildConnectPoint.X + tmp_x, tmp_sewer.ChildConnectPoint.Y + tmp_y)
                    tmp_sewer.ChildConnectPoint = tmp_point
                Next
            End If
        Else
            ' Without IPOS the default graphics are generated again, on top of those full_load
            ' already made.
            MsgBox("Non-Critical: Graphical Data Block Not Found. Generating Default Graphics.")
            tmp_System.generate_graphics()
        End If
    End Sub
    ''' <summary>
    ''' Sets whether each sewer's elevation refers to the invert or the crown. Without a CRIV block,
    ''' every element is set to crown and its Sewer_Zu is lowered by the rise.
    ''' </summary>
    Private Sub readCRIV(ByRef open_file_reader As BinaryReader, ByRef tmp_System As QUALEZASystem) 'CRIV
        'CRIV block, if it exists, is to contain tables of data that override defaults and are elemental data.
        'It is widely understood that manhole and sewer have a 1:1 relationship. It is conceivable that elements 
        'may be arranged in such a manner that they have a multiple relationship. This block will id the manhole
        'element and multiple sewer elements to which related sesrialized data exists.
        Dim sewer_id As Integer
        Dim tmp_sewer As QUALEZASystem.ManholeSewer
        Dim tmp_string As String
        Dim record_count As Integer

        Dim bracket_test() As Byte
        Dim invert_ref As Boolean = False
        If find_block("CRIV", open_file_reader) Then
            open_file_reader.BaseStream.Position = open_file_reader.BaseStream.Position + 8
            ' The record count is an Int32 here, unlike the Int16 counts of the other blocks; each
            ' record is an Int16 sewer id plus a two-byte marker.
            record_count = open_file_reader.ReadInt32() 'number of sewers to modify
            bracket_test = New Byte() {0, 0}
            For i As Integer = 1 To record_count
                sewer_id = open_file_reader.ReadInt16()
                bracket_test = open_file_reader.ReadBytes(2)
                tmp_sewer = tmp_System.find_element(QUALEZASystem.ElementTypes.Sewer, sewer_id)
                ' A sewer that cannot be found throws, and the whole binary load is abandoned, not
                ' just this record.
                If tmp_sewer Is Nothing Then
                    tmp_string = "Sewer " & sewer_id.ToString & " could not be found!"
                    Throw New Exception(tmp_string)
                End If
                ' Only FF FF means invert; any other marker, including 00 00, means crown.
                If bracket_test(0) = &HFF And bracket_test(1) = &HFF Then
                    invert_ref = True
                Else
                    invert_ref = False
                End If
                If invert_ref = True Then
                    tmp_sewer.Sewer_ElevType = QUALEZASystem.ManholeSewer.ElevDatum.Invert
                Else
                    tmp_sewer.Sewer_ElevType = QUALEZASystem.ManholeSewer.ElevDatum.Crown
                End If
            Next
        Else
            MsgBox("Non-Critical: Crown/Invert Data Block Not Found. Assuming Crown Elevations.")
            For Each tmp_sewer In tmp_System.Elements.Values
                If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(tmp_sewer.GetType) = True Then
                    tmp_sewer.Sewer_ElevType = QUALEZASystem.ManholeSewer.ElevDatum.Crown
                    ' A box with Zu 100 and rise 3 becomes 97; any other type with Zu 100 and rise
                    ' 18 becomes 100 - 18/12 = 98.5. The result is stored back as text.
                    If tmp_sewer.Sewer_Type = UDSMathStructures.SewerType.BOX Then
                        tmp_sewer.Sewer_Zu = (CSng(tmp_sewer.Sewer_Zu) - CSng(tmp_sewer.Sewer_Rise)).ToString
                    Else
                        tmp_sewer.Sewer_Zu = (CSng(tmp_sewer.Sewer_Zu) - (CSng(tmp_sewer.Sewer_Rise) / 12.0F)).ToString
                    End If
                End If
            Next
        End If
    End Sub
    'finds a given data block
    Public Function find_block(ByVal blockName As String, ByRef openFileReader As BinaryReader, Optional ByVal parentPath As String = "JMBF/NUDS") As Boolean
        ' The name and every part of the parent path must be exactly four characters, the fixed
        ' tag width; otherwise the search fails without moving the stream.
        If blockName.Length <> 4 Then
            Return False
        End If
        Dim split_path() As String
        Dim parent_path_stack As New Stack
        Dim cnt As Integer
        ' Parts are pushed in path order, so the innermost parent (NUDS) is popped first and
        ' resolves its own parents by recursion before it scans.
        If parentPath.Length > 0 Then
            split_path = parentPath.Split(New Char() {"/"c})
            For cnt = 0 To split_path.Length - 1
                If split_path(cnt).Length <> 4 Then
                    Return False
                End If
                parent_path_stack.Push(split_path(cnt))
            Next
        End If
        ' Each search rewinds to offset 0, so blocks can be looked up in any order no matter where
        ' earlier reads left the reader.
        openFileReader.BaseStream.Seek(0, SeekOrigin.Begin)
        Return find_block(blockName, openFileReader, parent_path_stack)
    End Function
    ''' <summary>
    ''' With the default path, the call for JMBF finds it at offset 0, the call for NUDS scans from
    ''' offset 4 and stops on NUDS, and the outer call reads the NUDS header and scans its children
    ''' from offset 12. On success the stream is left on the found tag.
    ''' </summary>
    Public Function find_block(ByVal blockName As String, ByRef openFileReader As BinaryReader, ByVal parentPath As Stack) As Boolean
        Dim block_string As Char()
        Dim block_length As Integer
        Dim block_end As Integer
        Dim current_block As String

        If parentPath.Count > 0 Then
            current_block = CStr(parentPath.Pop())
            ' The result is ignored; only the position it leaves matters, which is the parent's
            ' tag when that is found.
            find_block(current_block, openFileReader, parentPath)
        End If
        block_string = openFileReader.ReadChars(4)
        If New String(block_string) = blockName Then
            openFileReader.BaseStream.Position = openFileReader.BaseStream.Seek(-4, SeekOrigin.Current)
            Return True
        ElseIf New String(block_string) = "JMBF" Then
            ' The JMBF level has no length field, so its scan runs to the end of the stream.
            block_end = CInt(openFileReader.BaseStream.Length)
        Else
            block_length = openFileReader.ReadInt32()
            ' The bound is taken from the position after the tag and length, and the loop also
            ' stops at the end of the stream.
            block_end = CInt(openFileReader.BaseStream.Position + block_length + 8)
        End If
        Do While (openFileReader.BaseStream.Position < block_end) AndAlso (openFileReader.BaseStream.Position < openFileReader.BaseStream.Length)
            block_string = openFileReader.ReadChars(4)
            If New String(block_string) = blockName Then
                openFileReader.BaseStream.Position = openFileReader.BaseStream.Seek(-4, SeekOrigin.Current)
                Return True
            Else
                block_length = openFileReader.ReadInt32()
                ' After 8 header bytes are read, skipping length - 8 means a block's stored length
                ' counts its own tag and length: a block at offset 12 with length 40 puts the next
                ' tag at 52.
                openFileReader.BaseStream.Position = openFileReader.BaseStream.Position + block_length - 8
            End If
        Loop
        Return False
    End Function
#End Region
#Region "partial load (XMLReader and XML)"
    ''' <summary>
    ''' Partial Load, primary method for loading systems as of 1/1/2010
    ''' Decentralized using XML..Hooray for XPath!
    ''' </summary>
    ''' <param name="open_file_stream"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function partial_load(ByVal open_file_stream As Stream) As FSASystem
        ' Builds a new system from a whole XML document; parse and conversion exceptions are not
        ' caught here, so LoadFSASystem reports them and full_load falls back to the binary
        ' blocks.
        Dim xml_loader As XmlDocument = New XmlDocument
        Dim tmp_system As New QUALEZASystem
        Dim pan_x, pan_y As Single
        Dim attr_value As String
        pan_x = 0.0F
        pan_y = 0.0F
        tmp_system.is_loading = True
        ' Whitespace-only nodes are dropped because PreserveWhitespace defaults to False, but a
        ' comment or declaration among the document's top-level nodes or QUALEZA_SYSTEM's children
        ' fails the XmlElement cast in the loops below.
        xml_loader.Load(open_file_stream)
        For Each xml_openElement As XmlElement In xml_loader.ChildNodes
            If xml_openElement.Name = "QUALEZA_SYSTEM" Then
                ' GetAttribute returns an empty string for a missing attribute, so absent text
                ' fields load as empty instead of failing.
                tmp_system.Name = xml_openElement.GetAttribute("NAME")
                tmp_system.Description = xml_openElement.GetAttribute("DESCRIPTION")

                If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadGDSP) Then
                    attr_value = xml_openElement.GetAttribute("BG_COLOR")
                    ' as_integer and as_single are given the full type range as limits, and the
                    ' colour is rebuilt from one packed ARGB integer.
                    tmp_system.BackgroundColor = System.Drawing.Color.FromArgb(attr_value.as_integer(Integer.MinValue, Integer.MaxValue))
                    attr_value = xml_openElement.GetAttribute("ZOOM")
                    tmp_system.ScaleMultiplier = attr_value.as_single(Single.MinValue, Single.MaxValue)
                    attr_value = xml_openElement.GetAttribute("PAN_X")
                    pan_x = attr_value.as_single(Single.MinValue, Single.MaxValue)
                    attr_value = xml_openElement.GetAttribute("PAN_Y")
                    pan_y = attr_value.as_single(Single.MinValue, Single.MaxValue)

                    ' When the LoadGDSP option is off, colour, zoom and pan are not touched at
                    ' all.
                    tmp_system.PanFactor = New System.Drawing.PointF(pan_x, pan_y)
                End If
                Dim xml_enum_element As XmlElement
                Dim nodeType As String
                For Each xml_enum_element In xml_openElement.ChildNodes
                    nodeType = xml_enum_element.Name

                    If nodeType = "CONSTRAINTS" Then
                        ' Constraint values are copied as text with no conversion, unlike the
                        ' binary path, which formats Singles.
                        tmp_system.MinBuriedFt = xml_enum_element.GetAttribute("BURIED_DEPTH")
                        tmp_system.Kd = xml_enum_element.GetAttribute("DEPTH_2_SIZE")
                        tmp_system.Vmax = xml_enum_element.GetAttribute("MAX_VELOCITY")
                        tmp_system.Dmin = xml_enum_element.GetAttribute("MIN_PIPE")
                        tmp_system.exInfo_Wmin = xml_enum_element.GetAttribute("MIN_TRENCH")
                        tmp_system.Vmin = xml_enum_element.GetAttribute("MIN_VELOCITY")
                        tmp_system.Lmax_r = xml_enum_element.GetAttribute("RURAL_DIST")
                        tmp_system.exInfo_Ss = xml_enum_element.GetAttribute("TRENCH_SLOPE")
                        tmp_system.Lmax_u = xml_enum_element.GetAttribute("URBAN_DIST")
                        tmp_system.Cu = xml_enum_element.GetAttribute("URBAN_COEFF")
                        ' Boolean.Parse accepts only True or False, in any case and with
                        ' surrounding spaces; a missing DENVER_SPECS gives an empty string and
                        ' throws.
                        If Boolean.Parse(xml_enum_element.GetAttribute("DENVER_SPECS")) Then
                            tmp_system.ZENDELIXTc = QUALEZASystem.YesNo.Yes
                        Else
                            tmp_system.ZENDELIXTc = QUALEZASystem.YesNo.No
                        End If
                        tmp_system.HGL_o = xml_enum_element.GetAttribute("TAILWATER")

                    ElseIf nodeType = "RAINFALL" Then

                        tmp_system.IForm_A = xml_enum_element.GetAttribute("EMPERICAL_A")
                        tmp_system.IForm_B = xml_enum_element.GetAttribute("EMPERICAL_B")
                        tmp_system.IForm_C = xml_enum_element.GetAttribute("EMPERICAL_C")
                        tmp_system.IForm_P1 = xml_enum_element.GetAttribute("RAIN_DEPTH")
                        ' Enum.Parse matches the member name case-sensitively and also accepts a
                        ' numeric string; an unknown name throws.
                        tmp_system.IType = CType([Enum].Parse(GetType(UDSMathStructures.IntensityMethod), xml_enum_element.GetAttribute("RAIN_TYPE")), UDSMathStructures.IntensityMethod)
                        tmp_system.retPd = xml_enum_element.GetAttribute("RAIN_PERIOD")
                    ElseIf nodeType = "RAIN_TABLE" Then
                        tmp_system.ITable_005 = xml_enum_element.GetAttribute("RAIN_005")
                        tmp_system.ITable_010 = xml_enum_element.GetAttribute("RAIN_010")
                        tmp_system.ITable_020 = xml_enum_element.GetAttribute("RAIN_020")
                        tmp_system.ITable_030 = xml_enum_element.GetAttribute("RAIN_030")
                        tmp_system.ITable_040 = xml_enum_element.GetAttribute("RAIN_040")
                        tmp_system.ITable_060 = xml_enum_element.GetAttribute("RAIN_060")
                        tmp_system.ITable_120 = xml_enum_element.GetAttribute("RAIN_120")
                    ElseIf nodeType = "ELEMENTS" Then
                        If load_UDelements(xml_enum_element, tmp_system) Then
                            'slick, just like we planned it.
                        Else
                            Return Nothing
                        End If

                    ElseIf nodeType.StartsWith("IMAGES") Then
                        If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadIMGL) Then
                            Me.loadImages(xml_enum_element, tmp_system)
                        End If

                    ElseIf nodeType.StartsWith("PROFILES") Then
                        If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadProf) Then
                            Me.loadProfiles(xml_enum_element, tmp_system)
                        End If
                    End If
                Next
                ' Only the first QUALEZA_SYSTEM element is read; anything after it is ignored.
                Exit For
            End If
        Next
        tmp_system.is_loading = False
        Return tmp_system
    End Function

    ''' <summary>
    ''' Two passes over the same children: first every ELEMENT node becomes an element and is added,
    ''' then each node is matched to its element by KEY and connected, so every element exists
    ''' before any connecting starts.
    ''' </summary>
    Public Function load_UDelements(ByRef xml_parent_element As XmlElement, ByRef tmp_system As QUALEZASystem) As Boolean
        Dim tmp_element As QUALEZASystem.ManholeSewer
        Dim tmp_xml_element As XmlElement
        For Each tmp_xml_element In xml_parent_element.ChildNodes
            If tmp_xml_element.Name.StartsWith("ELEMENT") = True Then
                tmp_element = QUALEZASystem.ManholeSewer.ElementFromXml(tmp_xml_element)
                ' A Nothing from ElementFromXml is simply not added.
                If tmp_element IsNot Nothing Then
                    tmp_system.Elements.AddElement(tmp_element)
                End If
            End If
        Next
        For Each tmp_xml_element In xml_parent_element.ChildNodes
            If tmp_xml_element.Name.StartsWith("ELEMENT") = True Then
                For Each tmp_element In tmp_system.Elements.Values
                    ' A linear search over all elements in the system, including those from
                    ' earlier ELEMENTS nodes; the first matching Key wins, and a node whose KEY
                    ' matches none is not connected.
                    If tmp_xml_element.GetAttribute("KEY") = tmp_element.Key Then
                        QUALEZASystem.ManholeSewer.Connect_From_XML(tmp_element, tmp_xml_element)
                        Exit For
                    End If
                Next
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Walks the direct children with an XPathNavigator and appends each BG_IMAGE to image_list in
    ''' document order; other child nodes are passed over.
    ''' </summary>
    Public Function loadImages(ByRef xmlParentElement As XmlElement, ByRef tmpSystem As QUALEZASystem) As Boolean
        Dim newImage As TELRORIA.tagged_image
        Dim xml_iterator As Xml.XPath.XPathNavigator = xmlParentElement.CreateNavigator()
        If xml_iterator.MoveToFirstChild Then
            'we are now pointing at an image
            Do
                If xml_iterator.LocalName = "BG_IMAGE" Then
                    newImage = loadImage(xml_iterator)
                    tmpSystem.image_list.Add(newImage)
                End If
            Loop While xml_iterator.MoveToNext
        End If
    End Function
    ''' <summary>
    ''' Integer.Parse and Boolean.Parse throw on a missing or malformed attribute, and that
    ''' exception ends the whole XML load.
    ''' </summary>
    Public Function loadImage(ByVal xmlIterator As Xml.XPath.XPathNavigator) As TELRORIA.tagged_image

        Dim newImage As New TELRORIA.tagged_image
        Dim loc_x As Integer = 0
        Dim loc_y As Integer = 0
        Dim lighten As Boolean

        newImage.filename = xmlIterator.GetAttribute("FILENAME", "")
        newImage.Caption = xmlIterator.GetAttribute("CAPTION", "")
        loc_x = Integer.Parse(xmlIterator.GetAttribute("LOC_X", ""))
        loc_y = Integer.Parse(xmlIterator.GetAttribute("LOC_Y", ""))
        newImage.Screen_X = loc_x
        newImage.Screen_Y = loc_y
        loc_x = Integer.Parse(xmlIterator.GetAttribute("SIZE_X", ""))
        loc_y = Integer.Parse(xmlIterator.GetAttribute("SIZE_Y", ""))
        newImage.Screen_Width = loc_x
        newImage.Screen_Height = loc_y
        ' Matching ignores case; an unknown or missing value turns the caption off.
        Select Case xmlIterator.GetAttribute("CAPTION_LOC", "").ToUpper
            Case "TOP"
                newImage.Cap_Loc = TELRORIA.tagged_image.Caption_Location.Top
            Case "BOTTOM"
                newImage.Cap_Loc = TELRORIA.tagged_image.Caption_Location.Bottom
            Case "LEFT"
                newImage.Cap_Loc = TELRORIA.tagged_image.Caption_Location.Left
            Case "RIGHT"
                newImage.Cap_Loc = TELRORIA.tagged_image.Caption_Location.Right
            Case "CENTER"
                newImage.Cap_Loc = TELRORIA.tagged_image.Caption_Location.Center
            Case Else
                newImage.Cap_Loc = TELRORIA.tagged_image.Caption_Location.Off
        End Select
        ' Unlike GRAYSCALE below, a missing or unrecognised ENABLED value just means disabled
        ' instead of throwing.
        If xmlIterator.GetAttribute("ENABLED", "").ToUpper = "TRUE" Then
            newImage.Enabled = True
        Else
            newImage.Enabled = False
        End If
        newImage.draw_grayscale = Boolean.Parse(xmlIterator.GetAttribute("GRAYSCALE", ""))
        newImage.Use_Custom_Ratio = Boolean.Parse(xmlIterator.GetAttribute("USE_CUSTOM_ASPECT", ""))
        ' With SIZE_X 400 and SIZE_Y 300 the derived aspect is 0.75; / on two Integers gives a
        ' Double, so the ratio is not cut to 0.
        If newImage.Use_Custom_Ratio Then
            newImage.Aspect = CSng(xmlIterator.GetAttribute("ASPECT_RATIO", ""))
        Else
            ' Without one the saved size keeps the picture's ratio (height over width), which
            ' Update_Image needs to size it.
            newImage.Aspect = CSng(newImage.Screen_Height / newImage.Screen_Width)
        End If
        lighten = Boolean.Parse(xmlIterator.GetAttribute("LIGHTEN", ""))
        newImage.opacity = CInt(xmlIterator.GetAttribute("OPACITY", ""))
        ' Valid pairs are LIGHTEN false with OPACITY 100, or LIGHTEN true with any other opacity;
        ' LIGHTEN false with 60, or true with 100, throws.
        If (newImage.opacity = 100) = lighten Then
            Throw New Exception("Error Loading Images: Opacity is recorded incorrectly for " & newImage.Caption)
        End If
        ' Only enabled images go through Update_Image; disabled ones keep just their recorded
        ' settings.
        If newImage.Enabled Then
            TELRORIA.tagged_image.Update_Image(newImage)
        End If
        Return newImage
    End Function

    ''' <summary>
    ''' Uses the same sibling walk as loadImages, but each PROFILE node is passed with the target
    ''' system to Profile.LoadFromXml, and no result is collected here.
    ''' </summary>
    Public Function loadProfiles(ByRef xmlParentElement As XmlElement, ByRef tmpSystem As QUALEZASystem) As Boolean
        Dim xml_iterator As Xml.XPath.XPathNavigator = xmlParentElement.CreateNavigator()
        If xml_iterator.MoveToFirstChild Then
            Do
                If xml_iterator.LocalName = "PROFILE" Then
                    QUALEZASystem.Profile.LoadFromXml(xml_iterator, tmpSystem)
                End If
            Loop While xml_iterator.MoveToNext
        End If
    End Function
#End Region

End Class
End Namespace
