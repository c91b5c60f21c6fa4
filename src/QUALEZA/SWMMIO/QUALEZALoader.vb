' Builds a QUALEZASystem from a comma-separated text file read strictly line by line in card
' order. The order is the name, the description, the design constraints, the rainfall type and the
' rainfall data. Then come a manhole count followed by two lines per manhole, and a sewer count
' followed by one line per sewer. Manhole lines create ManholeSewer elements and record their
' upstream sewer and downstream links in a Sewer_Connection_Dictionary. Sewer lines then fill in
' the element that already carries that sewer number. After all cards are read, the connection
' network is assembled, graphics are generated and scaled to the screen, and validation messages
' are shown. Any parse failure shows its message and yields Nothing.
Imports TELRORIA.SWMMIO
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports System.Windows.Forms
Imports TELRORIA
Imports Serial_Collections


Namespace SWMMIO

''' <summary>
''' Reads the comma-separated QUALEZA DAT cards, one card per line in fixed order, into a
''' QUALEZASystem.
''' </summary>
Public Class QUALEZALoader : Inherits Loader

    Public Overrides ReadOnly Property About() As String
        Get
            Return "A text format loader for QUALEZA DAT files. The QUALEZA DAT format was originally devised by Alex Sample for the original QUALEZA. Written by Jordan Example with the assistance of Casey Placeholder"
        End Get
    End Property
    Public Overrides ReadOnly Property AssociatedObjectGraph() As System.Type
        Get
            Return GetType(qualeza.QUALEZASystem)
        End Get
    End Property
    Public Overrides ReadOnly Property Filter() As String
        Get
            Return "*.dat QUALEZA File|*.dat"
        End Get
    End Property
    Public Overrides ReadOnly Property FriendlyName() As String
        Get
            Return "QUALEZA DAT Loader"
        End Get
    End Property
    Public Overrides ReadOnly Property Functionality() As Integer
        Get
            Return 100
        End Get
    End Property
    Public Overrides ReadOnly Property RequiredModuleInterfaceVersion() As Integer
        Get
            Return 2
        End Get
    End Property
    
    ''' <summary>
    ''' Returns Nothing when the file cannot be opened, Nothing when any card fails to parse, and
    ''' otherwise the loaded system, even if validation found problems.
    ''' </summary>
    Public Overrides Function LoadFSASystem(ByVal FileName As String) As TELRORIA.FSASystem
        Dim temp As String = ""

        Dim i As Integer

        Dim myReader As System.IO.StreamReader
        Dim Stream As FileStream
        Try
            ' Opening is kept in its own Try so a missing or locked file returns before any system
            ' is built or the Finally below runs.
            Stream = New FileStream(FileName, FileMode.Open, FileAccess.Read)
            myReader = New StreamReader(Stream)
            Stream.Position = 0
        Catch ex As Exception
            Return Nothing
        End Try
        Dim newSystem As New QUALEZASystem
        Dim sc_dict As New Sewer_Connection.Sewer_Connection_Dictionary


        ' The flag stays True while properties are filled from raw text; it is cleared after the
        ' network is assembled, and again after the Try for the error path.
        newSystem.is_loading = True
        Try
            '* 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789
            '* General Design Standards Parameters
            '------------------------------------------------------------------------------------------------------
            'CARD 1 = SYSTEM NAME (SYSTEM_NAME)   15 COLUMNS
            '-------------------------------------------------
            'CARD 2 = 
            '( DESCRIPTION   55 columns)
            '-------------------------------------------------
            'CARD 3
            '( MinBuried_Ft,   DESIGN_Dmin,    DESIGN_Vmax,  DESIGN_Vmin,  DESIGN_Wmin,   DESIGN_Ss,     DESIGN_Kd,    MAX_Lr,  MAX_Lu,    DESIGN_Cu,   Code for ZENDELIX-Tc ) 
            '( (F6.2),      (F5.2),            (F5.2),       (F4.2),       (F6.3),         (F5.4),           (F3.1),      (F3.0),  (F3.0)    (F5),       (Y/N) )
            '* Sewer Sub-basin Data
            '-------------------------------------------------------------------------------------------------------
            'CARD 4 = Rainfall Identification 
            '(I_TYPE,     DESIGN_Pd)
            '(integer 1,   4 character)
            '-------------------------------------------------
            'CARD 5 = Rainfall Intensity Table (in/hr) OR Rainfall Intensity Formula
            '(INT_005,   INT_010,    INT_020,    INT_030,   INT_040,   INT_060,    INT_120)
            '( (F5.2),   (F5.2),     (F5.2),     (F5.2),    (F5.2),      (F5.2),     (F5.2)  )
            'QUALEZA MANHOLE DATA
            '-------------------------------------------------
            'CARD 6 = Number of Manholes
            '( MNHLS )
            '-------------------------------------------------
            'CARD 7.1 = Manhole Information
            '( NS,     SEWER_z1,   SEWER_NU,   SEWER_ND,    SEWER_ND1,    SEWER_ND2, SEWER_ND3, SEWER_ND4 )
            '( (I5),   (I4),       (F6.1),      (F5.1),     (F6.1),       (F6.1),    (F6.1),     (F6.1)   )
            '-------------------------------------------------
            'CARD 7.2 = Manhole Sub-Basin Data
            '(  SEWER_Qtotal,    SEWER_Qlocal,     BASN_A,    BASN_C,    BASN_C5,      BASN_Lo,   BASN_So,    BASN_Lf,   BASN_Vf   )
            '(  (F9.4),         (F9.4),           (F6.1),     (F6.2),   (F6.2),       (F5.0),     (F6.5),   (F6.0),        (F6.2) )
            'QUALEZA SEWER DATA
            '-------------------------------------------------
            'CARD 8 = Number of Sewers
            '(SEWERS)
            '-------------------------------------------------
            'CARD 9
            '( KS,     SEWER_Ls,    SEWER_Ss,    SEWER_Zu,   SEWER_N,  SEWER_Kb, Km, NTYPE, Rise or Y, Span or B )
            'read the system name
            temp = myReader.ReadLine
            ' ReadLine returns Nothing at end of file, so a truncated file makes the next Trim or
            ' Split throw and ends in the Catch below.
            newSystem.Name = temp
            'read the system description
            temp = myReader.ReadLine
            newSystem.Description = temp
            'read the design constraints data line
            temp = myReader.ReadLine
            Dim delim() As Char = {","}
            ' Fields are split on every comma with no quoting, so no field may contain a comma;
            ' each field is trimmed and assigned as text.
            Dim parts() As String = temp.Split(delim)
            If parts.Length <> 11 Then Throw New Exception("Invalid File! Design Constrains (Card 3) must contain 11 fields")
            parts(0) = parts(0).Trim
            newSystem.MinBuriedFt = parts(0)
            parts(1) = parts(1).Trim
            newSystem.Dmin = parts(1)
            parts(2) = parts(2).Trim
            newSystem.Vmax = parts(2)
            parts(3) = parts(3).Trim
            newSystem.Vmin = parts(3)
            parts(4) = parts(4).Trim
            newSystem.exInfo_Wmin = parts(4)
            parts(5) = parts(5).Trim
            newSystem.exInfo_Ss = parts(5)
            parts(6) = parts(6).Trim
            newSystem.Kd = parts(6)
            parts(7) = parts(7).Trim
            newSystem.Lmax_r = parts(7)
            parts(8) = parts(8).Trim
            newSystem.Lmax_u = parts(8)
            parts(9) = parts(9).Trim
            newSystem.Cu = parts(9)
            ' Only "Y" or "y" turns the option on; any other text, including an empty field, means
            ' No.
            parts(10) = parts(10).Trim.ToUpper
            If parts(10) = "Y" Then
                newSystem.ZENDELIXTc = QUALEZASystem.YesNo.Yes
            Else
                newSystem.ZENDELIXTc = QUALEZASystem.YesNo.No
            End If
            'read the rainfall type                      
            temp = myReader.ReadLine
            parts = Nothing
            parts = temp.Split(delim)
            If parts.Length <> 2 Then Throw New Exception("Invalid File! Rainfall Identification (Card 4) must contain 2 fields")
            parts(0) = parts(0).Trim
            ' Because Or evaluates both sides, an empty first field throws on parts(0)(0) instead
            ' of failing the length test; either way the load ends in the Catch.
            If parts(0).Length > 1 Or Char.IsDigit(parts(0)(0)) = False Then Throw New Exception("Invalid File! Rainfall Identification Type (Card 4, field 1) must be a single digit integer")
            Dim int_typ As Integer = parts(0)
            ' Only 1 selects the formula; any other digit, e.g. "2" or "0", selects the intensity
            ' table.
            If int_typ = 1 Then
                newSystem.IType = UDSMathStructures.IntensityMethod.Formula
            Else
                newSystem.IType = UDSMathStructures.IntensityMethod.Table
            End If
            parts(1) = parts(1).Trim
            newSystem.RetPd = parts(1)
            'read rainfall formula data      
            temp = myReader.ReadLine
            parts = Nothing
            parts = temp.Split(delim)
            ' Card 5's layout depends on the type just read from card 4: seven table intensities,
            ' or four formula values (1-hour depth, A, B, C).
            If newSystem.IType = UDSMathStructures.IntensityMethod.Table Then
                If parts.Length <> 7 Then Throw New Exception("Invalid File! Rainfall Intensity Table (Card 5) must contain 7 Entries" & vbLf & "(5, 10, 20, 30, 40, 60 and 120 minute readings)")
                newSystem.ITable_005 = parts(0).Trim
                newSystem.ITable_010 = parts(1).Trim
                newSystem.ITable_020 = parts(2).Trim
                newSystem.ITable_030 = parts(3).Trim
                newSystem.ITable_040 = parts(4).Trim
                newSystem.ITable_060 = parts(5).Trim
                newSystem.ITable_120 = parts(6).Trim
            Else
                If parts.Length <> 4 Then Throw New Exception("Invalid File! Rainfall Intensity Table (Card 5) must contain 4 Entries" & vbLf & "(1-hr depth, A, B, C)")
                newSystem.IForm_P1 = parts(0).Trim
                parts(1) = parts(1).Trim
                newSystem.IForm_A = parts(1)
                parts(2) = parts(2).Trim
                newSystem.IForm_B = parts(2)
                parts(3) = parts(3).Trim
                newSystem.IForm_C = parts(3)
            End If
            'read the  manhole header
            temp = myReader.ReadLine
            temp = temp.Trim
            Dim temp_array() As Char = temp.ToCharArray
            If temp.is_integer = False Then Throw New Exception("Invalid File! Number of Manholes(Card 6) must be an integer")
            Dim nodeCount As Integer = CType(temp, Integer)
            ' Each manhole consumes two lines, card 7.1 then card 7.2, so the count on card 6 must
            ' match exactly or later cards are read out of place.
            For i = 1 To nodeCount
                Dim new_manhole As New QUALEZASystem.ManholeSewer
                temp = myReader.ReadLine
                temp = temp.Trim
                Dim parts3() As String = temp.Split(delim)
                If parts3.Length <> 8 Then Throw New Exception("Invalid File! Manhole Information (Card 7.1) must have 8 entries")
                parts3(0) = parts3(0).Trim
                new_manhole.ManholeNumber = CType(parts3(0), Integer)
                parts3(1) = parts3(1).Trim
                new_manhole.Manhole_Zu = parts3(1)
                parts3(2) = parts3(2).Trim
                new_manhole.SewerNumber = CShort(Int32.Parse(parts3(2)))
                ' The sewer number on this card is tied to this manhole through SetUpstream, which
                ' later lets AssembleConnectionNetwork link elements.
                sc_dict.SetUpstream(Int32.Parse(parts3(2)), new_manhole)
                parts3(3) = parts3(3).Trim
                ' Converted implicitly from text, so a non-numeric count throws. Only the first
                ' chld_cnt of the four link fields are read; e.g. 2 registers fields 4 and 5 and
                ' ignores 6 and 7, while 0 or less registers none. All eight fields must still be
                ' present.
                Dim chld_cnt As Integer = parts3(3)
                If chld_cnt > 0 Then
                    parts3(4) = parts3(4).Trim
                    sc_dict.SetDownstream(Int32.Parse(parts3(4)), new_manhole)
                End If
                If chld_cnt > 1 Then
                    parts3(5) = parts3(5).Trim
                    sc_dict.SetDownstream(Int32.Parse(parts3(5)), new_manhole)
                End If
                If chld_cnt > 2 Then
                    parts3(6) = parts3(6).Trim
                    sc_dict.SetDownstream(Int32.Parse(parts3(6)), new_manhole)
                End If
                If chld_cnt > 3 Then
                    parts3(7) = parts3(7).Trim
                    sc_dict.SetDownstream(Int32.Parse(parts3(7)), new_manhole)
                End If

                temp = myReader.ReadLine
                temp = temp.Trim
                parts = temp.Split(delim)
                If parts.Length <> 9 Then Throw New Exception("Invalid File! Manhole Sub-Basin (Card 7.2) must have 9 entries")
                'process the manhol subbasin data
                parts(0) = parts(0).Trim
                new_manhole.Sewer_Qtotal = parts(0)
                parts(1) = parts(1).Trim
                new_manhole.Sewer_Qlocal = parts(1)
                parts(2) = parts(2).Trim
                new_manhole.Basin_A = parts(2)
                parts(3) = parts(3).Trim
                new_manhole.Basin_C = parts(3)
                parts(4) = parts(4).Trim
                new_manhole.Basin_C5 = parts(4)
                parts(5) = parts(5).Trim
                new_manhole.Basin_Lo = parts(5)
                parts(6) = parts(6).Trim
                new_manhole.Basin_So = parts(6)
                parts(7) = parts(7).Trim
                new_manhole.Basin_Lf = parts(7)
                parts(8) = parts(8).Trim
                new_manhole.Basin_Vf = parts(8)

                'add the manhole to the system
                DirectCast(new_manhole, TELRORIA.IFSAGUITwinPointObject).ParentConnectPoint = New PointF(200 + 5 * newSystem.Elements.Count, 200 + 15 * newSystem.Elements.Count)
                DirectCast(new_manhole, TELRORIA.IFSAGUITwinPointObject).ChildConnectPoint = New PointF(300 + 5 * newSystem.Elements.Count, 200 + 15 * newSystem.Elements.Count)

                new_manhole.Name = Nothing
                newSystem.Elements.AddElement(new_manhole)
            Next
            'read the  sewer header
            temp = myReader.ReadLine
            temp = temp.Trim
            temp_array = temp.ToCharArray
            ' Each character must be a digit, so a minus sign or space fails; an empty line passes
            ' the loop and then throws in CType.
            For i = 0 To temp_array.Length - 1
                If Char.IsDigit(temp_array(i)) = False Then Throw New Exception("Invalid File! Number of Sewers (Card 8) must be an integer")
            Next
            nodeCount = CType(temp, Integer)
            For i = 1 To nodeCount
                Dim new_sewer As QUALEZASystem.ManholeSewer
                temp = myReader.ReadLine
                temp = temp.Trim
                Dim parts3() As String = temp.Split(delim)
                If parts3.Length <> 10 Then Throw New Exception("Invalid File! Manhole Sub-Basin (Card 9) must have 10 entries")
                parts3(0) = parts3(0).Trim
                ' Sewer cards create nothing new: they look up the element whose sewer number
                ' matches KS, so each sewer must have appeared on some manhole card; a failed
                ' lookup makes the first assignment throw.
                new_sewer = DirectCast(newSystem.find_element(QUALEZASystem.ElementTypes.Sewer, Int32.Parse(Trim(parts3(0)))), QUALEZASystem.ManholeSewer)
                parts3(1) = parts3(1).Trim
                new_sewer.Sewer_Ls = parts3(1)
                parts3(2) = parts3(2).Trim
                new_sewer.Sewer_Ss = parts3(2)
                ' Field 3 is read out of order; it is assigned at the end, after the elevation
                ' datum and resolve method are set.
                parts3(4) = parts3(4).Trim
                new_sewer.Sewer_N = parts3(4)
                parts3(5) = parts3(5).Trim
                new_sewer.Sewer_Kb = parts3(5)
                parts3(6) = parts3(6).Trim
                new_sewer.Sewer_Km = parts3(6)
                parts3(7) = parts3(7).Trim
                Dim sewerType As Integer = parts3(7)
                ' 3 maps to ELLIPSE, 2 to BOX, and any other integer, including 1 or 0, to
                ' CIRCULAR.
                If sewerType = 3 Then
                    new_sewer.Sewer_Type = UDSMathStructures.SewerType.ELLIPSE
                ElseIf sewerType = 2 Then
                    new_sewer.Sewer_Type = UDSMathStructures.SewerType.BOX
                Else
                    new_sewer.Sewer_Type = UDSMathStructures.SewerType.CIRCULAR
                End If
                parts3(8) = parts3(8).Trim
                new_sewer.Sewer_Rise = parts3(8)
                parts3(9) = parts3(9).Trim
                new_sewer.Sewer_Span = parts3(9)
                parts3(3) = parts3(3).Trim
                ' Every loaded sewer gets the same datum and method, so the Zu value from the file
                ' is treated as an upstream crown elevation.
                new_sewer.Sewer_ElevType = QUALEZASystem.ManholeSewer.ElevDatum.Crown
                new_sewer.Sewer_ElevResolveType = QUALEZASystem.ManholeSewer.ElevMethod.UPSPointSlope
                new_sewer.Sewer_Zu = parts3(3)
            Next
            ' Runs only after all manhole and sewer cards, so every number recorded in sc_dict
            ' already has its element in the system.
            newSystem.AssembleConnectionNetwork(sc_dict)
            newSystem.is_loading = False
            newSystem.GUIWillMaintainPositions = False
            newSystem.generate_graphics()
            ' A square scaling area whose side is three quarters of the primary screen's working
            ' height; a 1040-pixel height gives 780 by 780.
            Dim new_area As New Drawing.RectangleF(0, 0, Screen.PrimaryScreen.WorkingArea.Height * 0.75, Screen.PrimaryScreen.WorkingArea.Height * 0.75)
            newSystem.scale_system(new_area, False)
            'start validation function
            Dim validator As New QUALEZA.Validator.QUALEZAValidator
            Dim val_results As TELRORIA.Validator.ValidationError() = validator.Validate(newSystem)

            Dim header_written As Boolean = False

            ' Errors are gathered into one message box, with the header written just before the
            ' first error; a null or empty result shows nothing.
            If Not val_results Is Nothing Then
                Dim stw As StringWriter = Nothing
                Dim sb As StringBuilder = Nothing
                For Each error_line As TELRORIA.Validator.ValidationError In val_results
                    If header_written = False Then
                        sb = New StringBuilder
                        stw = New StringWriter(sb)
                        stw.WriteLine("Validation results:")
                        header_written = True
                    End If
                    stw.WriteLine(error_line.ToString)
                Next
                If header_written = True Then
                    stw.Flush()
                    MsgBox(sb.ToString)
                    stw.Close()
                End If
            End If

        Catch ex As Exception
            ' Every parse or conversion error above lands here: the user sees the message and the
            ' method returns Nothing.
            MsgBox(ex.Message)
            newSystem = Nothing
        Finally
            ' Runs on both success and failure, so the file is always released after opening
            ' succeeds.
            myReader.DiscardBufferedData()
            Stream.Flush()
            myReader.Close()
            Stream.Close()
            myReader = Nothing
            Stream = Nothing
        End Try
        ' Connections are refreshed only for a system that loaded without an exception.
        If Not newSystem Is Nothing Then
            newSystem.RefreshConnections()
        End If
        If Not newSystem Is Nothing Then
            newSystem.is_loading = False
        End If
        Return newSystem
    End Function
End Class
End Namespace
