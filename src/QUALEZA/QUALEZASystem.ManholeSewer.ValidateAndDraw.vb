' Checks and draws one manhole-and-sewer element of a QUALEZA drainage system. The shared Validate
' method runs a fixed series of range tests over the element's fields and collects a
' ValidationError for each failure. Elements with SewerNumber 0 get only the manhole checks; all
' others also get flow, basin, time-of-concentration, pipe geometry and loss checks.
' find_available_ID asks the owning QUALEZASystem for the first free ID number. Draw uses outcode
' tests to skip elements lying wholly off the target rectangle, then draws the connecting line, an
' outfall or manhole icon and an optional name label.
Imports TELRORIA
Imports Serial_Collections
Partial Public Class QUALEZASystem
    Inherits FSAsystem


    Partial Public Class ManholeSewer
        'this class is an ugly weird beast, because QUALEZA relies on one struct and each ID
        'number treats it differently.
        'structure with IDnumber =0 only reads units and factors data to the structure.
        'other nodes read manhole data into structure and sewer data onto
        'their parent nodes sewer structure. each sewer has its own structure
        'defined and read, but the structure's smallnode field is for the
        'IDnum of a node that displays results along that sewer.

        Inherits LineElement


        ''' <summary>
        ''' Probes the container's find_element with ID 1, 2, 3 and so on until no element answers,
        ''' then returns that number. For example, with manholes 1, 2 and 3 present, it returns 4.
        ''' Once the probe number passes the type's maximum, it shows a message and returns -1. The
        ''' type check sits inside the loop, so an unlisted type raises an exception only when ID 1
        ''' is already taken. Container must be a QUALEZASystem or the cast throws.
        ''' </summary>
        Private Function find_available_ID(ByVal tgt_type As ElementTypes) As Short
            ' busy is raised for the length of the scan, and each Return path lowers it before
            ' leaving.
            busy = True
            Dim test_element As FSAGUIElement = Nothing
            Dim tgt_idnum As Integer = 1
            test_element = CType(Container, QUALEZASystem).find_element(tgt_type, tgt_idnum)
            Do While Not test_element Is Nothing
                tgt_idnum += 1
                test_element = CType(Container, QUALEZASystem).find_element(tgt_type, tgt_idnum)

                ' The limit is tested after the increment. When every ID from 1 to the maximum is
                ' taken, the probe number becomes maximum + 1 and -1 is returned.
                If tgt_type = ElementTypes.Manhole Then
                    If tgt_idnum > QUALEZA_Constants.MaxManholeID Then
                        MsgBox("System Exceeds the Maximum Number of Manholes!")
                        busy = False
                        Return -1
                    End If
                ElseIf tgt_type = ElementTypes.Sewer Then
                    If tgt_idnum > QUALEZA_Constants.MaxSewerID Then
                        MsgBox("System Exceeds the Maximum Number of Sewers!")
                        busy = False
                        Return -1
                    End If
                Else
                    MsgBox("Invalid Enumeration Value!")
                    Throw New Exception("Invalid Enumeration Value!")
                End If
            Loop

            busy = False
            ' A -1 result comes from the early returns only, so a value reaching here is a
            ' positive number that fits in Short.
            Return CShort(tgt_idnum)

        End Function

#Region " DATA VALIDATION "

        ''' <summary>
        ''' Returns Nothing when every check passes, so callers must handle a null array. Each
        ''' failed check grows the array by one with ReDim Preserve and appends an entry. With
        ''' reduce_output on, six or more counted entries are replaced by one summary entry naming
        ''' the element.
        ''' </summary>
        Public Shared Function Validate(ByRef current_element As ManholeSewer, Optional ByVal reduce_output As Boolean = True) As TELRORIA.Validator.ValidationError()
            Dim outvals() As TELRORIA.Validator.ValidationError = Nothing
            Dim count As Integer = 0

            ' SewerNumber 0 marks the outfall node. Only its manhole number and ground elevation
            ' are checked, and the method returns before any sewer or basin checks.
            If current_element.SewerNumber = 0 Then
                ' The accepted range is 0 through MaxManholeID inclusive. Any number outside it
                ' adds a warning.
                If current_element.ManholeNumber > QUALEZA_Constants.MaxManholeID Or _
                   current_element.ManholeNumber < 0 Then
                    Dim msg As String = "Manhole Number must be greater than 0 and less than " & QUALEZA_Constants.MaxManholeID.ToString
                    ReDim Preserve outvals(count)
                    outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                    count += 1
                End If
                ' is_single is given the lower and upper bounds for the field. A False result adds
                ' a warning whose text repeats those bounds.
                If Not current_element.Manhole_Zu.is_single(-1056000, 1056000) Then
                    Dim msg As String = "Manhole Ground Elevation must be between " & (-1056000.0).ToString & " and " & (1056000.0).ToString
                    ReDim Preserve outvals(count)
                    outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                    count += 1
                End If
                ' More than five counted entries are collapsed into one generic warning when
                ' reduce_output is set.
                If reduce_output And count > 5 Then
                    ReDim outvals(0)
                    outvals(0) = New TELRORIA.Validator.ValidationError(current_element, current_element.Name & " has validation errors.", TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                End If
                Return outvals
            End If

            ' Non-outfall elements repeat the two manhole checks before moving on to flow and
            ' basin data.
            If current_element.ManholeNumber > QUALEZA_Constants.MaxManholeID Or _
                current_element.ManholeNumber < 0 Then
                Dim msg As String = "Manhole Number must be greater than 0 and less than " & QUALEZA_Constants.MaxManholeID.ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            If Not current_element.Manhole_Zu.is_single(-1056000, 1056000) Then
                Dim msg As String = "Manhole Ground Elevation must be between " & (-1056000.0).ToString & " and " & (1056000.0).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If

            ' Total and local flows are both limited to the range 0 to 100000000.
            If Not current_element.Sewer_Qtotal.is_single(0, 100000000) Then
                Dim msg As String = "Manhole Design Flow (Total Known Flow) must be between " & (0).ToString & " and " & (100000000).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            If Not current_element.Sewer_Qlocal.is_single(0, 100000000) Then
                Dim msg As String = "Manhole Local Flow Contribution must be between " & (0).ToString & " and " & (100000000).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            ' Drainage area, runoff coefficients, lengths, slope and gutter velocity each get a
            ' fixed range. The two lengths share QUALEZA_Constants.max_length as their upper
            ' bound.
            If Not current_element.Basin_A.is_single(0, 68096000) Then
                Dim msg As String = "Manhole Drainage Area must be between " & (0).ToString & " and " & (68096000).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            If Not current_element.Basin_C.is_single(0, 1) Then
                Dim msg As String = "Urban Runoff Coeficient must be between " & (0).ToString & " and " & (1).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            If Not current_element.Basin_C5.is_single(0, 1) Then
                Dim msg As String = "Five Year Flow Coefficent must be between " & (0).ToString & " and " & (1).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            If Not current_element.Basin_Lo.is_single(0, CSng(QUALEZA_Constants.max_length)) Then
                Dim msg As String = "Overland Length must be between " & (0).ToString & " and " & QUALEZA_Constants.max_length.ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            If Not current_element.Basin_So.is_single(0, 10000000) Then
                Dim msg As String = "Overland Slope must be between " & (0).ToString & " and " & (10000000).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            If Not current_element.Basin_Lf.is_single(0, CSng(QUALEZA_Constants.max_length)) Then
                Dim msg As String = "Gutter Length must be between " & (0).ToString & " and " & QUALEZA_Constants.max_length.ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            If Not current_element.Basin_Vf.is_single(0, 100) Then
                Dim msg As String = "Gutter Velocity must be between " & (0).ToString & " and " & (100).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If

            ' The time-of-concentration estimate runs only when the element belongs to a system
            ' whose intensity method is Formula.
            If Not current_element.Container Is Nothing Then
                With CType(current_element.Container, QUALEZASystem)
                    If .IType = UDSMathStructures.IntensityMethod.Formula Then

                        If 1 = 1 Then
                            Try
                                Dim error_string As String = ""
                                Dim tmptc As Single
                                ' Rational method, Q = C·I·A, solved for intensity: I = Qlocal /
                                ' (C·A). Zero C or A gives an infinite intensity, not an
                                ' exception, and the next step then yields Tc = -B.
                                tmptc = CSng(current_element.Sewer_Qlocal) / _
                                (Single.Parse(current_element.Basin_C) * Single.Parse(current_element.Basin_A))
                                ' Inverts the intensity formula I = A·P1 / (B + Tc)^C for Tc.
                                ' Example: Qlocal 10, C 0.5 and area 4 give I = 5. With A = 50, P1
                                ' = 1, B = 10 and C = 1, Tc = -10 + (50/5)^1 = 0, which falls
                                ' below both minimums.
                                tmptc = -1 * Single.Parse(.IForm_B) + _
                                        (Single.Parse(.IForm_A) * Single.Parse(.IForm_P1) / tmptc) ^ _
                                        (1 / Single.Parse(.IForm_C))

                                ' Basin_C5 below the system's Cu value takes the rural rule, a
                                ' 10-minute minimum. Otherwise the urban rule applies, a 5-minute
                                ' minimum. Both produce Info entries and count toward the reduce
                                ' limit.
                                If current_element.Basin_C5 < .Cu Then
                                    If tmptc < 10.0 Then
                                        error_string = "Calculated Tc was less than the minimum of 10 minutes for rural areas. QUALEZA will use the minimum reccomended value." & _
       "Please verify this manholes area and average runoff coefficent, the system wide rainfall depth, and Rational Method Coefficents A,B and C."
                                        ReDim Preserve outvals(count)
                                        outvals(count) = New TELRORIA.Validator.ValidationError(current_element, error_string, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
                                        count += 1
                                    End If
                                ElseIf tmptc < 5.0 Then
                                    error_string = "Calculated Tc was less than the minimum of 5 minutes for urban areas. QUALEZA will use the minimum reccomended value." & _
    "Please verify this manholes area and average runoff coefficent, the system wide rainfall depth, and Rational Method Coefficents A,B and C."
                                    ReDim Preserve outvals(count)
                                    outvals(count) = New TELRORIA.Validator.ValidationError(current_element, error_string, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
                                    count += 1
                                End If
                            Catch ex As Exception
                                Dim error_string As String = "Error Calculating Tc. Please verify this manhole's area and average runoff coefficent, the system wide rainfall depth, and Rational Method Coefficents A,B and C."
                                ReDim Preserve outvals(count)
                                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, error_string, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
                                count += 1
                            End Try
                        End If
                    End If

                End With
            End If
            ' The lower bound of 0.00000001 rejects a zero-length sewer, even though the message
            ' quotes 0.
            If Not current_element.Sewer_Ls.is_single(0.00000001F, CSng(QUALEZA_Constants.max_length)) Then
                Dim msg As String = "Sewer Length must be between " & (0).ToString & " and " & QUALEZA_Constants.max_length.ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            ' Negative slopes are accepted, within a symmetric range of ±10000000.
            If Not current_element.Sewer_Ss.is_single(-10000000, 10000000) Then
                Dim msg As String = "Sewer Slope must be between -" & (10000000).ToString & " and " & (10000000).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            Dim gr_el As Single
            ' The upstream invert is checked against the ground elevation only when the ground
            ' text parses. If it doesn't, the ground-elevation warning above already covers it.
            If Single.TryParse(current_element.Manhole_Zu, gr_el) Then
                ' The upper bound is the manhole's own ground elevation, so a pipe invert above
                ' the ground surface is flagged.
                If Not current_element.Sewer_Zu.is_single(-1056000, gr_el) Then
                    Dim msg As String = "Sewer Upstream Elevation (" & current_element.Sewer_Zu & ") must be less than ground elevation (" & current_element.Manhole_Zu & ")"
                    ReDim Preserve outvals(count)
                    outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                    count += 1
                End If
            End If
            ' Manning's n must be strictly positive and at most 1.
            If Not current_element.Sewer_N.is_single(0.00000001F, 1) Then
                Dim msg As String = "Mannings Number must be between " & (0.00000001).ToString & " and " & (1).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            ' When Kb is in range, a non-zero value is then tested against the downstream link. A
            ' missing Parent, or a Parent whose SewerNumber is 0, means there is no outgoing
            ' sewer, so the loss is noted as Info.
            If Not current_element.Sewer_Kb.is_single(0, 10000) Then 'unknown range.
                Dim msg As String = "Bend Loss coefficent must be between 0 and 10000"
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            Else
                If current_element.Parent Is Nothing Then
                    ' Non-zero means an absolute value above 0.00000001, which lets tiny rounding
                    ' residue count as zero.
                    If Math.Abs(Single.Parse(current_element.Sewer_Kb)) > 0.00000001 Then
                        Dim msg As String = "Bend Loss only applies if there is an outgoing sewer."
                        ReDim Preserve outvals(count)
                        outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Info)

                    End If

                ElseIf CType(current_element.Parent, ManholeSewer).SewerNumber = 0 Then 'outfall
                    If Math.Abs(Single.Parse(current_element.Sewer_Kb)) > 0.00000001 Then
                        Dim msg As String = "Bend Loss only applies if there is an outgoing sewer (Sewer 0 is not treated like a sewer)."
                        ReDim Preserve outvals(count)
                        outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Info)

                    End If

                End If
            End If

            ' Lateral loss Km follows the same two-stage rule as bend loss Kb: first a range
            ' check, then an outgoing-sewer check.
            If Not current_element.Sewer_Km.is_single(0, 10000) Then 'unknown range (no  defined max value)
                Dim msg As String = "Lateral Loss Coefficent must be between 0 and 10000"
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            Else
                If current_element.Parent Is Nothing Then
                    If Math.Abs(Single.Parse(current_element.Sewer_Km)) > 0.00000001 Then
                        Dim msg As String = "Lateral Losses only apply if there is an outgoing sewer."
                        ReDim Preserve outvals(count)
                        outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Info)

                    End If

                ElseIf CType(current_element.Parent, ManholeSewer).SewerNumber = 0 Then 'outfall
                    If Math.Abs(Single.Parse(current_element.Sewer_Km)) > 0.00000001 Then
                        Dim msg As String = "Lateral Losses only apply if there is an outgoing sewer (Sewer 0 is not treated like a sewer)."
                        ReDim Preserve outvals(count)
                        outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Info)

                    End If

                End If
            End If

            ' Sewer_Type must match a defined member of the SewerType enumeration. Any other value
            ' gets a warning.
            If Not [Enum].IsDefined(GetType(UDSMathStructures.SewerType), current_element.Sewer_Type) Then
                Dim msg As String = "Cross Section Type must be either Circular (1), Box (2) or Ellipse (3)"
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If

            ' Rise and span share the range 0 to 360.
            If Not current_element.Sewer_Rise.is_single(0, 360) Then
                Dim msg As String = "Sewer rise must be between " & (0).ToString & " and " & (360).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If
            If Not current_element.Sewer_Span.is_single(0, 360) Then
                Dim msg As String = "Sewer span must be between " & (0).ToString & " and " & (360).ToString
                ReDim Preserve outvals(count)
                outvals(count) = New TELRORIA.Validator.ValidationError(current_element, msg, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                count += 1
            End If

            ' This final collapse uses the same rule as the outfall branch and applies to the full
            ' set of checks.
            If reduce_output And count > 5 Then
                ReDim outvals(0)
                outvals(0) = New TELRORIA.Validator.ValidationError(current_element, current_element.Name & " has validation errors.", TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
            End If
            Return outvals
        End Function

#End Region

#Region " DRAWING "

        'Structure Drawing
        Private Shared ManholeIcon, SelManholeIcon As Bitmap
        ''' <summary>
        ''' The icon bitmaps are shared by every instance and must be assigned before Draw runs.
        ''' Each icon has a separate selected version.
        ''' </summary>
        Private Shared OutfallIcon, SelOutfallIcon As Bitmap

        ''' <summary>
        ''' Works out whether the parent-to-child segment can touch TargetRect, picks the pen and
        ''' brush from the selection state and the element colour, then draws the line, the icon
        ''' and, optionally, the name. Pen and brush are created and disposed within one call.
        ''' </summary>
        Public Overrides Sub Draw(ByVal g As Graphics, ByVal TargetRect As RectangleF)
            ' Outcodes in the Cohen–Sutherland style: bit 8 means left of the rectangle, 4 right,
            ' 2 above and 1 below. A zero code means the point is inside.
            Dim p1Zone, p2Zone As Integer
            'check to see if either point is within the target rectangle
            'Rectangles use origin of top left = 0,0 i.e. -y is up the screen,
            'and the bottom right has the greater y coordinate.
            Dim DrawingTextFlag As Boolean = False
            Dim BrushColor As Brush
            Dim DrawPen As Pen
            Dim NamePoint As PointF

            Dim newcolor, oldcolor As Color
            Dim rgbres(2) As Integer

            oldcolor = Container.BackgroundColor

            ' find out which zone points lie in.
            If m_ParentConnectPoint.X < TargetRect.Left Then
                p1Zone = p1Zone Or 8
            End If
            If m_ParentConnectPoint.X > TargetRect.Right Then
                p1Zone = p1Zone Or 4
            End If
            If m_ParentConnectPoint.Y < TargetRect.Top Then
                p1Zone = p1Zone Or 2
            End If
            If m_ParentConnectPoint.Y > TargetRect.Bottom Then
                p1Zone = p1Zone Or 1
            End If

            If m_ChildConnectPoint.X < TargetRect.Left Then
                p2Zone = p2Zone Or 8
            End If
            If m_ChildConnectPoint.X > TargetRect.Right Then
                p2Zone = p2Zone Or 4
            End If
            If m_ChildConnectPoint.Y < TargetRect.Top Then
                p2Zone = p2Zone Or 2
            End If
            If m_ChildConnectPoint.Y > TargetRect.Bottom Then
                p2Zone = p2Zone Or 1
            End If

            ' When both points share an outside bit, the segment lies wholly beyond that edge and
            ' nothing is drawn. For example, both points to the left gives 8 And 8 = 8, which is
            ' skipped. One left and one right gives 8 And 4 = 0, which is drawn even if the
            ' segment misses the rectangle.
            If (p1Zone And p2Zone) = 0 Then
                ' something is visible, we could be smart and clip the bit 
                '   that isn't, but just draw the thing completely

                'set the pen color.

                If m_Selected Then
                    'mix the colors of the two elements, then invert the result to show the 
                    'target type is different from the current elements type, if 
                    'the two are the same, show an outline.
                    newcolor = Container.BackgroundColor()
                    Dim i As Integer
                    ' Red selection would not stand out on a red element or background. In that
                    ' case each channel is averaged with the background and shifted by 192 modulo
                    ' 255. Example: red (255,0,0) on white averages to (255,128,128) and becomes
                    ' (192,65,65).
                    If Color.ToArgb = Drawing.Color.Red.ToArgb Or newcolor.ToArgb = Drawing.Color.Red.ToArgb Then
                        rgbres(0) = CType((CInt(Me.Color.R) + newcolor.R) / 2, Integer)
                        rgbres(1) = CType((CInt(Me.Color.G) + newcolor.G) / 2, Integer)
                        rgbres(2) = CType((CInt(Me.Color.B) + newcolor.B) / 2, Integer)
                        For i = 0 To 2
                            rgbres(i) = (rgbres(i) + 192) Mod 255
                        Next
                        m_SelectedColor = Color.FromArgb(255, rgbres(0), rgbres(1), rgbres(2))
                    Else
                        m_SelectedColor = Drawing.Color.Red
                    End If
                    DrawPen = New Pen(m_SelectedColor)
                    BrushColor = New SolidBrush(m_SelectedColor)
                Else
                    DrawPen = New Pen(m_Color)
                    BrushColor = New SolidBrush(m_Color)
                End If


                'add arrows if desired
                If Not Container Is Nothing Then
                    ' GetOption returns an Object that may be Nothing. It is converted with CBool
                    ' only when present.
                    Dim toggle As Object = Container.GetOption("Arrows")
                    If Not toggle Is Nothing AndAlso CBool(toggle) Then
                        ' The container's custom cap becomes the start cap, so an arrowhead
                        ' appears at the start of each DrawLine call.
                        DrawPen.StartCap = Drawing2D.LineCap.Custom
                        DrawPen.CustomStartCap = Container.GetDrawingCap

                    End If

                    toggle = Container.GetOption("Labels")
                    If Not toggle Is Nothing AndAlso CBool(toggle) Then

                        DrawingTextFlag = True
                    End If
                End If

                'set the pens dash style, draw the line.

                DrawPen.DashStyle = Me.DashType
                DrawPen.Width = Me.LineWeight
                ' An outfall has no upstream manhole. The parent point is reset to 10 units below
                ' the child point (Y grows downward), so a short stub is drawn. The field itself
                ' is overwritten and keeps that value after Draw returns.
                If Me.SewerNumber = 0 Then
                    m_ParentConnectPoint = m_ChildConnectPoint
                    m_ParentConnectPoint.Y += 10
                End If

                ' The midpoint splits the line into two DrawLine calls. With arrows on, the start
                ' cap is drawn at the parent point and again at the midpoint.
                NamePoint.X = (m_ChildConnectPoint.X + m_ParentConnectPoint.X) / 2
                NamePoint.Y = (m_ChildConnectPoint.Y + m_ParentConnectPoint.Y) / 2

                'draw the line (manhole to manhole)
                g.DrawLine(DrawPen, m_ParentConnectPoint, NamePoint)
                g.DrawLine(DrawPen, NamePoint, m_ChildConnectPoint)
                DrawPen.DashStyle = Drawing2D.DashStyle.Solid 'reset the pen for drawing the icons and text
                If Me.SewerNumber = 0 Then
                    'if sewer number == 0 draw the outfall icon 
                    'draw selected or not
                    'put the icon at the childconnect point.
                    If m_Selected Then
                        ' Subtracting half the icon's width and height centres the image on the
                        ' child connect point.
                        g.DrawImage(SelOutfallIcon, m_ChildConnectPoint.X - SelOutfallIcon.Width / 2.0F, m_ChildConnectPoint.Y - SelOutfallIcon.Height / 2.0F)
                    Else
                        g.DrawImage(OutfallIcon, m_ChildConnectPoint.X - OutfallIcon.Width / 2.0F, m_ChildConnectPoint.Y - OutfallIcon.Height / 2.0F)
                    End If
                Else
                    'else draw the manhole icon
                    'draw selected or not
                    'draw the icon.
                    'put the icon at the childconnect point.
                    If m_Selected Then
                        g.DrawImage(SelManholeIcon, m_ChildConnectPoint.X - SelManholeIcon.Width / 2.0F, m_ChildConnectPoint.Y - SelManholeIcon.Height / 2.0F)


                    Else
                        ' The manhole icon is centred on the child point in the same way as the
                        ' outfall icon.
                        g.DrawImage(ManholeIcon, m_ChildConnectPoint.X - ManholeIcon.Width / 2.0F, m_ChildConnectPoint.Y - ManholeIcon.Height / 2.0F)
                    End If
                End If

                'cleanup the pen.
                DrawPen.Dispose()
                'end draw icon
                'draw name?
                If DrawingTextFlag Then
                    ' The label uses the same brush colour as the line, so a selected element's
                    ' name takes the selection colour.
                    GraphicsTools.DrawName(Me, Name, BrushColor, g)
                End If
                ' The brush is created and disposed only inside the visible branch, so an element
                ' that is skipped allocates nothing.
                BrushColor.Dispose()
            End If
        End Sub

#End Region

    End Class


End Class
