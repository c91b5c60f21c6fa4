' Builds and draws a longitudinal sewer profile between two ManholeSewer elements of a
' QUALEZASystem. initialize finds the chain of elements that joins them by following Parent links
' in either direction, and stores it as a linked list. Draw measures the physical bounds, then
' builds pen/path pairs for the ground, manhole and sewer outlines, adding HGL and EGL lines after
' a valid model run, and rotates them 180 degrees. Draw_Window then paints axes, labels, tick
' marks, pipe names and a legend around a picture area, using the bounds and elevation scale set
' during Draw, so Draw must run first. Every method that walks the stored list rewinds its shared
' cursor with Goto_Head before starting.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports TELRORIA

Partial Public Class QUALEZASystem
    Inherits TELRORIA.FSASystem

#Region "Profile Class"
    Partial Public Class Profile
        ''' <summary>
        ''' This constant has two roles. It is the vertical exaggeration in scale_elevation, where
        ''' one foot of elevation becomes 20 drawing units. It is also the largest font pixel size
        ''' allowed for the legend, the pipe names and the axis labels.
        ''' </summary>
        Protected Const m_height_mult As Single = 20

        ''' <summary>
        ''' Returns True only when both keys resolve to elements and a Parent chain joins them. Any
        ''' exception, including the one raised below when no path exists, ends in the Catch and
        ''' returns False. On success m_profile_data_list always runs in Parent order, whichever
        ''' element was passed first.
        ''' </summary>
        Public Function initialize(ByVal element_key1 As String, ByRef element_key2 As String, ByRef m_system As QUALEZASystem) As Boolean
            Try
                ' Without a system there is nothing to look the keys up in, so the profile is
                ' reset and the container is left unassigned.
                If m_system Is Nothing = False Then
                    m_container = m_system
                Else
                    reset()
                    Return False
                End If

                ' Both keys are resolved through the container's Elements collection and typed as
                ' ManholeSewer, which is what the path search and drawing code read.
                Dim start_obj As ManholeSewer = m_container.Elements(element_key1)
                Dim end_obj As ManholeSewer = m_container.Elements(element_key2)

                If start_obj Is Nothing = True Or end_obj Is Nothing = True Then
                    Return False
                End If

                m_start_element = start_obj 'start element in upstream direction
                m_end_element = end_obj 'end element

                ' find_path may call initialize again with the keys swapped. In that case the
                ' start and end fields come back swapped, and the list it returns is the one that
                ' inner call stored.
                m_profile_data_list = find_path(Me)
                If m_profile_data_list Is Nothing = True Then
                    m_start_element = Nothing
                    m_end_element = Nothing
                    m_container = Nothing
                    reset()
                    ' The throw is caught by this method's own Catch. In practice it only turns
                    ' the failure into a False return after the fields above have been cleared.
                    Throw New Exception("Could not find a path between the selected elements!")
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Walks Parent links from the start element, appending each one to a new list, until the
        ''' end element's key is met or an element has no Parent. If that walk fails, the same walk
        ''' is tried from the end element. On a hit from the end, the profile is re-initialised with
        ''' the keys reversed, so the stored list again starts at the element whose Parent chain
        ''' reaches the other. Example: A.Parent = B and B.Parent = C, with start C and end A. The
        ''' first walk stops at once, the second finds C, and the result is A, B, C.
        ''' </summary>
        Private Shared Function find_path(ByRef source As Profile) As Double_Link_List
            'First look for end point moving upstream
            Dim item As FSAGUIElement = source.m_start_element
            ' The list's head is the first node; each added node becomes the cursor's next node.
            Dim profile_list As New Double_Link_List(item)
            Dim currentElement As IFSAGUIChild

            profile_list.Goto_Head()
            While 1 = 1

                ' Matching is done by Key, not by reference, so the comparison holds even if the
                ' list stores a different instance with the same key.
                If profile_list.Value.Key = source.m_end_element.Key Then
                    Return profile_list
                End If

                currentElement = profile_list.Value
                ' An element with no Parent ends the chain, so the end element is not reachable in
                ' this direction.
                If currentElement.Parent Is Nothing = True Then
                    Exit While
                End If

                item = currentElement.Parent

                profile_list.Add_Next(item)
                profile_list.Goto_Next()
            End While

            'End point not found moving upstream so check downstream

            item = source.m_end_element
            ' This list is only used to prove the reverse chain exists. The list actually kept
            ' comes from the recursive initialize call below.
            profile_list = New Double_Link_List(item)

            profile_list.Goto_Head()
            While 1 = 1

                If profile_list.Value.Key = source.m_start_element.Key Then
                    ' The recursive call passes the container so that the inner initialize
                    ' reassigns it to the same system.
                    source.initialize(source.m_end_element.Key, source.m_start_element.Key, source.m_container)
                    Return source.m_profile_data_list
                End If

                currentElement = profile_list.Value
                If currentElement.Parent Is Nothing = True Then
                    Exit While
                End If

                item = currentElement.Parent

                profile_list.Add_Next(item)
                profile_list.Goto_Next()
            End While
            ' Neither element lies on the other's Parent chain, for example two branches that meet
            ' only further along, so no profile exists.
            Return Nothing
        End Function

        ''' <summary>
        ''' Rebuilds the profile for the two elements using the container from an earlier
        ''' initialize, then returns the paths in profile coordinates. The x values are feet of pipe
        ''' length and the y values are elevation scaled by scale_elevation. Any failure, including
        ''' invalid data or path, returns Nothing rather than a partial array.
        ''' </summary>
        Public Function Draw(ByRef element1 As FSAGUIElement, ByRef element2 As FSAGUIElement) As penPathPair()
            Try
                'First initialize the current profile data
                Me.initialize(element1.Key, element2.Key, m_container)
                'Make sure that current data is valid for drawing
                If Validate_Data(Me) = False Then Throw New Exception("Invalid Data!")
                If Validate_Path(Me) = False Then Throw New Exception("Profile Path is Invalid!")

                Dim canvas() As penPathPair = Nothing
                ' A 180 degree rotation about the origin negates both coordinates, so a point at
                ' 300 ft and 80 units becomes (-300, -80). Elevations then grow upward on a y-down
                ' surface, and the list's head ends up at the right-hand side.
                Dim rotationMatrix As New Matrix
                rotationMatrix.Rotate(180.0F)

                ' This must come before any drawing: it sets m_min_height, which every
                ' scale_elevation call subtracts.
                Me.Get_Physical_Bounds()
                ' Geometry is built first, so the HGL and EGL entries are appended after it and
                ' drawn on top.
                Me.Draw_Geometry(canvas)

                ' Hydraulic and energy grade lines only exist after a valid model run, so without
                ' one only the physical geometry is returned.
                If CType(Me.Container, QUALEZASystem).Valid_Model_Run = YesNo.Yes Then
                    Me.Draw_HGL(canvas)
                    Me.Draw_EGL(canvas)
                End If

                Dim lcv As Integer
                For lcv = 0 To canvas.Length - 1
                    ' Every entry is transformed, so the geometry, HGL and EGL keep their relative
                    ' positions.
                    canvas(lcv).Path.Transform(rotationMatrix)
                Next

                rotationMatrix.Dispose()
                rotationMatrix = Nothing
                Return canvas
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The helpers are called in painting order, so later ones draw over earlier ones; the
        ''' legend's white box comes last and covers anything beneath it. Each helper returns False
        ''' on its own failure, which is ignored here. The helpers read m_Phys_Prof_Area and the
        ''' height range, so Draw must have run beforehand.
        ''' </summary>
        Public Sub Draw_Window(ByRef g As System.Drawing.Graphics, ByRef TargetRect As Rectangle, ByRef picture_area As Rectangle)

            draw_axes(TargetRect, picture_area, g)
            draw_axes_labels(Me, TargetRect, picture_area, g)
            draw_tick_marks(Me, TargetRect, picture_area, g)
            draw_annotation(Me, TargetRect, picture_area, g)
            draw_legend(Me, TargetRect, picture_area, g)

        End Sub

        ''' <summary>
        ''' Draws a boxed key in the picture's bottom-right corner. It uses the same colours and
        ''' dash styles as Draw_HGL (blue dashed) and Draw_EGL (red dotted).
        ''' </summary>
        Private Shared Function draw_legend(ByRef source As Profile, ByRef window_area As Rectangle, ByRef picture_area As Rectangle, ByRef g As Graphics) As Boolean
            Try
                Dim w_diff As Double = (window_area.Width - picture_area.Width)
                Dim h_diff As Double = (window_area.Height - picture_area.Height)

                Dim border_pen As New Pen(Color.Black, 2)
                Dim hgl_pen As New Pen(Color.Blue, 2)
                hgl_pen.DashStyle = Drawing2D.DashStyle.Dash
                Dim egl_pen As New Pen(Color.Red, 2)
                egl_pen.DashStyle = Drawing2D.DashStyle.Dot

                Dim FontsizeNumber As Single

                ' The font size is the picture's shorter side divided by 30. For a 600 by 300
                ' picture that is 10 px; for 1200 by 900 it would be 30 but is capped at 20 below.
                If picture_area.Width > picture_area.Height Then
                    FontsizeNumber = (picture_area.Height / 30)
                Else
                    FontsizeNumber = (picture_area.Width / 30)
                End If

                If FontsizeNumber > m_height_mult Then
                    FontsizeNumber = m_height_mult 'This is the max font size allowed
                End If

                Dim legendFont As New Font(FontFamily.GenericSerif, FontsizeNumber, FontStyle.Regular, GraphicsUnit.Pixel) 'Makes the Legend label font

                ' The box is twice the width of the text "HGL" plus 4 px, and 2.25 lines tall.
                ' That leaves the left half for the sample lines and the right half for the two
                ' labels.
                Dim border_width As Single = ((2 * g.MeasureString("HGL", legendFont).Width) + 4)
                Dim border_height As Single = (2.25 * g.MeasureString("HGL", legendFont).Height)

                ' The box is anchored so that its bottom-right corner sits on the picture's
                ' bottom-right corner.
                Dim border_area As New Rectangle(picture_area.Right - border_width, picture_area.Bottom - border_height, border_width, border_height)
                g.FillRectangle(Brushes.White, border_area) 'Draws a white background for the legend

                g.DrawRectangle(border_pen, border_area)
                ' The HGL sample line sits a quarter of the way down the box and the EGL line
                ' three quarters down, matching the two stacked labels.
                Dim starting_point As New PointF(border_area.Left + 2, border_area.Top + (border_height / 4))
                Dim ending_point As New PointF(border_area.Left + (border_width / 2) - 2, (border_area.Top + (border_height / 4)))
                g.DrawLine(hgl_pen, starting_point, ending_point)
                starting_point = New PointF(border_area.Left + 2, border_area.Bottom - (border_height / 4))
                ending_point = New PointF(border_area.Left + (border_width / 2) - 2, (border_area.Bottom - (border_height / 4)))
                g.DrawLine(egl_pen, starting_point, ending_point)
                ' These points now serve as text origins in the right half: HGL at the top of the
                ' box and EGL at its vertical middle.
                starting_point = New PointF(border_area.Left + (border_width / 2), (border_area.Top + 2))
                ending_point = New PointF(border_area.Left + (border_width / 2), (border_area.Top + (border_height / 2)))
                g.DrawString("HGL", legendFont, Brushes.Black, starting_point)
                g.DrawString("EGL", legendFont, Brushes.Black, ending_point)

                border_pen.Dispose()
                hgl_pen.Dispose()
                egl_pen.Dispose()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes each node's Name along the profile, tilted 22 degrees. Placement starts at the
        ''' picture's right edge and moves left by each pipe's length, which matches the 180 degree
        ''' flip Draw applies to the geometry.
        ''' </summary>
        Private Shared Function draw_annotation(ByRef source As Profile, ByRef window_area As Rectangle, ByRef picture_area As Rectangle, ByRef g As Graphics) As Boolean
            Try
                ' The x scale is pixels per foot of pipe. The physical height already includes the
                ' factor of 20, so 20 times y_scale turns feet above the minimum into pixels.
                ' Example: a range of 100 to 110 ft in a 200 px picture gives a height of 200 and
                ' y_scale 1, so an invert at 105 lands 100 px above the bottom.
                Dim x_scale As Double = picture_area.Width / source.m_Phys_Prof_Area.Width
                Dim y_scale As Double = picture_area.Height / source.m_Phys_Prof_Area.Height

                Dim current_element_data As ManholeSewer
                Dim manhole_string As String
                Dim last_point_diplayed As PointF
                Dim current_label_location As New PointF(0, 0)
                Dim start_element As New PointF(0, 0)
                ' end_element carries the running left end of the previous pipe; it starts at the
                ' right edge for the head node.
                Dim end_element As New PointF(picture_area.Right, 0)

                source.m_profile_data_list.Goto_Head()

                Dim FontsizeNumber As Single

                If picture_area.Width > picture_area.Height Then
                    FontsizeNumber = (picture_area.Height / 30)
                Else
                    FontsizeNumber = (picture_area.Width / 30)
                End If

                If FontsizeNumber > m_height_mult Then
                    FontsizeNumber = m_height_mult 'This is the max font size allowed
                End If

                Dim manhole_nameFont As New Font(FontFamily.GenericSerif, FontsizeNumber, FontStyle.Regular, GraphicsUnit.Pixel) 'Draws the manhole names
                Dim RotatepathWriting As New GraphicsPath
                Dim reverserotationMatrix As New Matrix
                Dim stringFormater As New StringFormat
                stringFormater.FormatFlags = (StringFormatFlags.NoWrap Or StringFormatFlags.NoClip)
                stringFormater.Alignment = StringAlignment.Near

                ' The at_End test comes after the label is drawn, so the last node is named as
                ' well.
                While 1 = 1
                    RotatepathWriting.Reset()
                    reverserotationMatrix.Reset()
                    current_element_data = source.m_profile_data_list.Value
                    manhole_string = current_element_data.Name
                    last_point_diplayed.X = end_element.X
                    ' The upstream invert is placed at the right end of the pipe and the
                    ' downstream invert at its left end, because the profile runs right to left.
                    last_point_diplayed.Y = (picture_area.Bottom - (source.scale_elevation(current_element_data.upstreamInvert, y_scale)))
                    ' The pipe's left end is its right end less its length in pixels. Example: 300
                    ' ft at 0.5 px per foot, starting at x = 400, ends at x = 250.
                    end_element.X = (last_point_diplayed.X - (x_scale * Single.Parse(current_element_data.Sewer_Ls)))
                    end_element.Y = (picture_area.Bottom - (source.scale_elevation(current_element_data.downstreamInvert, y_scale)))
                    ' The label is anchored at the midpoint of the pipe's invert line.
                    current_label_location.X = (last_point_diplayed.X + end_element.X) / 2
                    current_label_location.Y = (last_point_diplayed.Y + end_element.Y) / 2

                    RotatepathWriting.AddString(manhole_string, manhole_nameFont.FontFamily, manhole_nameFont.Style, manhole_nameFont.Size, current_label_location, stringFormater) 'Adds text to the path with correct font style
                    ' The rotation is about the label's own anchor, so the text stays on its pipe
                    ' while tilting.
                    reverserotationMatrix.RotateAt(22.0F, current_label_location) 'Rotates the path
                    RotatepathWriting.Transform(reverserotationMatrix)
                    g.FillPath(Brushes.Black, RotatepathWriting) 'Draws the path (MANHOLE NAME)

                    If source.m_profile_data_list.at_End() = True Then
                        Exit While
                    End If
                    source.m_profile_data_list.Goto_Next()
                End While

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Draws eleven-ish evenly spaced ticks on each axis. The step is a tenth of the span,
        ''' rounded to one decimal, and ticks run from 0 until the running total passes the span.
        ''' The x labels count feet from the picture's left edge; the y labels show actual
        ''' elevations.
        ''' </summary>
        Private Shared Function draw_tick_marks(ByRef source As Profile, ByRef window_area As Rectangle, ByRef picture_area As Rectangle, ByRef g As Graphics) As Boolean
            Try
                Dim s_interval As Double = source.m_Phys_Prof_Area.Width
                Dim p_interval As Double = picture_area.Width
                ' Example: a profile 523 ft long gives a step of 52.3, so ticks fall at 0, 52.3,
                ' 104.6 and so on.
                Dim interval As Double = CSng(Round(s_interval / 10, 1))
                Dim x_unit_interval As Double = p_interval / s_interval
                Dim y_unit_interval As Double
                Dim starting_point As Double = 0
                Dim p_start As Integer = 0
                Dim draw_pen As New Pen(Color.Black)
                Dim label As String = "0.0"
                Dim x_s_format As String = "0.0"
                Dim y_s_format As String = "0.0"
                Dim label_width As Single = 0
                Dim label_height As Single = 0
                Dim numberfontSize As Single

                ' Number fonts are the shorter picture side divided by 35, capped at 12 px, so
                ' they stay smaller than the label fonts.
                If picture_area.Width > picture_area.Height Then
                    numberfontSize = (picture_area.Height / 35)
                Else
                    numberfontSize = (picture_area.Width / 35)
                End If

                If numberfontSize > 12 Then
                    numberfontSize = 12 'This is the max font size allowed
                End If

                Dim horizantalNumberFont As New Font(FontFamily.GenericSerif, numberfontSize, FontStyle.Regular, GraphicsUnit.Pixel)

                ' Longer spans get fewer decimals: 10000 ft or more shows whole numbers, 1000 ft
                ' or more one decimal, and anything less two.
                If s_interval >= 10000 Then
                    x_s_format = "0"
                ElseIf s_interval >= 1000 Then
                    x_s_format = "0.0"
                Else
                    x_s_format = "0.00"
                End If

                While starting_point <= s_interval
                    ' The tick's pixel x is its distance times pixels per foot, offset by the
                    ' picture's left edge.
                    p_start = (x_unit_interval * starting_point) + picture_area.X
                    g.DrawLine(draw_pen, p_start, picture_area.Y + picture_area.Height, p_start, picture_area.Y + picture_area.Height + 4)
                    label = starting_point.ToString(x_s_format)
                    label_width = g.MeasureString(label, horizantalNumberFont).Width
                    label_height = g.MeasureString(label, horizantalNumberFont).Height
                    ' The text is shifted left by its width, so its right edge ends 5 px past the
                    ' tick.
                    g.DrawString(label, horizantalNumberFont, Brushes.Black, p_start - label_width + 5, picture_area.Y + picture_area.Height + 4)
                    starting_point += interval
                End While

                ' The vertical axis uses the unscaled span in feet, so its labels can be offset
                ' from m_min_height directly.
                s_interval = source.m_max_height - source.m_min_height
                p_interval = picture_area.Height
                interval = CSng(Round(s_interval / 10, 1))
                y_unit_interval = p_interval / s_interval
                starting_point = 0
                p_start = 0
                label = "0.0"
                y_s_format = "0.0"
                label_width = 0

                If s_interval >= 10000 Then
                    y_s_format = "0"
                ElseIf s_interval >= 1000 Then
                    y_s_format = "0.0"
                Else
                    y_s_format = "0.00"
                End If

                While starting_point <= s_interval
                    ' Ticks are measured up from the picture's bottom. Example: a 100 to 110 ft
                    ' range in a 200 px picture gives 20 px per foot, so the 5 ft tick sits 100 px
                    ' above the bottom.
                    p_start = p_interval + picture_area.Y - (y_unit_interval * starting_point)
                    g.DrawLine(draw_pen, picture_area.X, p_start, picture_area.X - 4, p_start)
                    ' The label adds back the minimum, so with a minimum of 100 the 5 ft tick
                    ' reads "105.00".
                    label = (starting_point + source.m_min_height).ToString(y_s_format)
                    label_width = g.MeasureString(label, horizantalNumberFont).Width
                    label_height = g.MeasureString(label, horizantalNumberFont).Height
                    g.DrawString(label, horizantalNumberFont, Brushes.Black, picture_area.X - label_width - 3, p_start - (label_height / 2))
                    starting_point += interval
                End While

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Places the rotated "Elevation (Ft)" label left of the picture, "Distance (Ft)" below it,
        ''' and the profile's Name at the top of the window. The font em size is the smaller margin
        ''' divided by 4, capped at 20.
        ''' </summary>
        Private Shared Function draw_axes_labels(ByRef source As Profile, ByRef window_area As Rectangle, ByRef picture_area As Rectangle, ByRef g As Graphics) As Boolean
            Try
                Dim left_margin As Double = Abs(picture_area.X - window_area.X)
                Dim bottom_margin As Double = Abs(window_area.Bottom - picture_area.Bottom)
                Dim FontsizeNumber As Single
                Dim maxSize As Double
                Dim labelPath As New GraphicsPath
                Dim stringFormater As New StringFormat
                Dim transformationMatrix As New Matrix

                'Scale the axis label font down so the labels fit in the space beside the picture area

                If left_margin > bottom_margin Then
                    FontsizeNumber = (bottom_margin / 4)
                Else
                    FontsizeNumber = (left_margin / 4)
                End If

                If FontsizeNumber > m_height_mult Then
                    FontsizeNumber = m_height_mult 'This is the max font size allowed
                End If

                stringFormater.Alignment = StringAlignment.Center

                ' maxSize approximates the tick-number font size. It is used to push the axis
                ' labels clear of the tick numbers.
                If left_margin > bottom_margin Then
                    maxSize = CSng(picture_area.Height / 35)
                Else
                    maxSize = CSng(picture_area.Width / 35)
                End If

                If maxSize > 12 Then
                    maxSize = 12 'This is the max font size allowed
                End If

                ' The vertical label sits 5.5 number-font sizes left of the picture, enough to
                ' clear right-aligned elevation numbers, and is centred on the picture's height.
                Dim x As Single = ((maxSize * 5.5))
                x = (picture_area.Left - x)
                Dim y As Single = ((picture_area.Height / 2) + picture_area.Y)
                Dim targetPoint As New PointF(x, y)
                ' The style argument 4 is FontStyle.Underline, so both axis labels are underlined.
                labelPath.AddString("Elevation (Ft)", FontFamily.GenericSerif, 4, FontsizeNumber, targetPoint, stringFormater)
                ' Rotating -90 degrees about the anchor turns the text to read bottom to top,
                ' centred on the same point.
                transformationMatrix.RotateAt(-90, targetPoint)
                labelPath.Transform(transformationMatrix)
                g.FillPath(Brushes.Black, labelPath)

                stringFormater.Alignment = StringAlignment.Center
                ' This point is half a picture width in from the window's right edge. It is the
                ' picture's centre when the picture touches the window's right side. The label
                ' sits two number-font sizes below the picture, under the tick numbers.
                x = (window_area.Right - (picture_area.Width / 2))
                y = picture_area.Bottom + ((2 * maxSize))
                targetPoint = New PointF(x, y)
                labelPath.Dispose()
                labelPath = New GraphicsPath
                labelPath.AddString("Distance (Ft)", FontFamily.GenericSerif, 4, FontsizeNumber, targetPoint, stringFormater) 'Draws the distance label on the X axis
                g.FillPath(Brushes.Black, labelPath)

                x = left_margin + ((picture_area.Width / 2) + window_area.Y)
                y = window_area.Y
                targetPoint = New PointF(x, y)
                labelPath.Dispose()
                labelPath = New GraphicsPath
                ' The title's em size is 1 plus 5% of the picture height, rounded to an integer; a
                ' 300 px picture gives 16.
                labelPath.AddString(source.Name, FontFamily.GenericSerif, 4, CInt(1 + 0.05 * picture_area.Height), targetPoint, stringFormater) 'Draws the profile name on the draw area
                g.FillPath(Brushes.Black, labelPath)

                labelPath.Dispose()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Draws only the bottom and left edges of the picture area, forming the two axes.
        ''' </summary>
        Private Shared Function draw_axes(ByRef window_area As Rectangle, ByRef picture_area As Rectangle, ByRef g As Graphics) As Boolean
            Try
                Dim border_pen As New Pen(Color.Black, 2)
                Dim lower_right As New PointF(picture_area.Width + picture_area.X, picture_area.Height + picture_area.Y)
                Dim lower_left As New PointF(picture_area.X, picture_area.Height + picture_area.Y)
                Dim upper_left As New PointF(picture_area.X, picture_area.Y)

                g.DrawLine(border_pen, lower_right, lower_left)
                g.DrawLine(border_pen, lower_left, upper_left)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sets the extents the drawing is scaled by: the width is the length of the profile's pipes
        ''' (every node but the end element), and the height spans the lowest to the highest elevation
        ''' drawn (ground, inverts, crowns and, after a valid model run, HGL and EGL), in the units of
        ''' scale_elevation. m_min_height and m_max_height keep that span in feet.
        ''' </summary>
        Private Sub Get_Physical_Bounds()
            Dim element As ManholeSewer
            Dim length As Double = 0
            Dim elevations As New List(Of Double)
            ' Grade elevations are only counted when they will be drawn, so the vertical range
            ' matches what Draw produces.
            Dim with_grades As Boolean = CType(Me.Container, QUALEZASystem).Valid_Model_Run = YesNo.Yes

            Me.m_profile_data_list.Goto_Head()
            Do
                element = Me.m_profile_data_list.Value
                elevations.Add(Single.Parse(element.Manhole_Zu))
                ' The end check comes before the pipe values are added, so the end node
                ' contributes its ground elevation and, if it is the outfall, its upstream grades,
                ' but no pipe length, inverts or crowns.
                If Me.m_profile_data_list.at_End Then
                    ' Draw_HGL and Draw_EGL end on the outfall's upstream grade when it is the end.
                    If with_grades And element.Parent Is Nothing Then
                        elevations.Add(element.Sewer_WU)
                        elevations.Add(element.Sewer_EU)
                    End If
                    Exit Do
                End If
                ' An empty length adds nothing, so such a pipe has zero width in the drawing.
                If element.Sewer_Ls <> "" Then length += Single.Parse(element.Sewer_Ls)
                elevations.Add(element.upstreamInvert())
                elevations.Add(element.downstreamInvert())
                elevations.Add(element.upstreamCrown())
                elevations.Add(element.downstreamCrown())
                If with_grades Then
                    elevations.Add(element.Sewer_WU)
                    elevations.Add(element.Sewer_WD)
                    elevations.Add(element.Sewer_EU)
                    elevations.Add(element.Sewer_ED)
                End If
                Me.m_profile_data_list.Goto_Next()
            Loop

            m_min_height = elevations.Min()
            m_max_height = elevations.Max()
            ' Example: elevations from 100 to 112.5 ft give a height of 20 × 12.5 = 250 units,
            ' while the width stays in plain feet.
            m_Phys_Prof_Area = New RectangleF(0, 0, CSng(length), CSng(scale_elevation(m_max_height)))
        End Sub

        ''' <summary>
        ''' Converts an elevation in feet to drawing units measured from m_min_height. With a
        ''' minimum of 100, an elevation of 103.5 becomes 70, or 35 when scale_mult is 0.5. The
        ''' result is only meaningful after Get_Physical_Bounds has set the minimum.
        ''' </summary>
        Private Function scale_elevation(ByVal Value As Double, Optional ByVal scale_mult As Double = 1) As Double
            Return m_height_mult * scale_mult * (Value - m_min_height)
        End Function

        ''' <summary>
        ''' This is the exact inverse of scale_elevation for the same scale_mult: 100 + 70 / 20
        ''' gives back 103.5.
        ''' </summary>
        Private Function unscale_elevation(ByVal Value As Double, Optional ByVal scale_mult As Double = 1) As Double
            Return m_min_height + (Value / (m_height_mult * scale_mult))
        End Function

        ''' <summary>
        ''' Walks the list in consecutive pairs and adds three pen/path pairs per pipe: the ground
        ''' line (brown), the manhole and crown outline (black), and the pipe invert (black). Each
        ''' pipe's x span runs from the running distance to that distance plus the pipe's length.
        ''' The manhole and ground ends are inset 2 ft so neighbouring shapes do not overlap. The
        ''' method assumes the list holds at least two nodes.
        ''' </summary>
        Private Sub Draw_Geometry(ByRef canvas() As penPathPair)
            Dim pen_path_array_index As Integer = 0
            Dim starting_distance As Single = 0
            Dim start_x As Single
            Dim last_top As Single
            Dim top As Single
            Dim last_bottom As Single
            Dim bottom As Single
            Dim last_crown As Single
            Dim crown As Single
            ' Single.MinValue marks that no pipe has been drawn yet, so the first pipe gets no
            ' connecting segment.
            Dim last_dist As New PointF(Single.MinValue, Single.MinValue)
            Dim last_point As PointF
            Dim current_point As PointF
            Dim current_value As Single


            Dim previous_element_data As ManholeSewer
            Dim current_element_data As ManholeSewer

            ' The cursor always stays on the current node of the pair, so the at_End test below
            ' ends the loop after the last pipe.
            Me.m_profile_data_list.Goto_Head()
            previous_element_data = Me.m_profile_data_list.Value
            Me.m_profile_data_list.Goto_Next()
            current_element_data = Me.m_profile_data_list.Value

            start_x = 0
            While 1 = 1
                ' The first pass creates indices 0 to 2. Each later pass extends the array by
                ' three, so a three-pipe profile ends with nine entries.
                If canvas Is Nothing = True Then
                    pen_path_array_index = 0
                    ReDim canvas(2)
                Else
                    pen_path_array_index = canvas.Length
                    ReDim Preserve canvas(pen_path_array_index + 2)
                End If

                canvas(pen_path_array_index) = New penPathPair 'ground line graphics path (brown color) (1)
                canvas(pen_path_array_index).Path = New GraphicsPath
                canvas(pen_path_array_index).Pen = New Pen(Color.Brown, 2.0)
                canvas(pen_path_array_index).Pen.DashStyle = Drawing2D.DashStyle.Solid

                canvas(pen_path_array_index + 1) = New penPathPair 'manhole graphics path (black color) (2)
                canvas(pen_path_array_index + 1).Path = New GraphicsPath
                canvas(pen_path_array_index + 1).Pen = New Pen(Color.Black, 2.0)
                canvas(pen_path_array_index + 1).Pen.DashStyle = Drawing2D.DashStyle.Solid

                canvas(pen_path_array_index + 2) = New penPathPair 'sewer graphics path (black color) (3)
                canvas(pen_path_array_index + 2).Path = New GraphicsPath
                canvas(pen_path_array_index + 2).Pen = New Pen(Color.Black, 2.0)
                canvas(pen_path_array_index + 2).Pen.DashStyle = Drawing2D.DashStyle.Solid

                ' Ground comes from each node's Manhole_Zu. The previous node gives the upstream
                ' ground and the current node the downstream ground, while the inverts and crowns
                ' both belong to the previous node's pipe.
                last_top = CType(scale_elevation(Single.Parse(previous_element_data.Manhole_Zu)), Single)
                starting_distance = start_x
                last_bottom = CType(scale_elevation(previous_element_data.upstreamInvert()), Single)

                last_crown = CType(scale_elevation(previous_element_data.upstreamCrown()), Single)

                top = CType(scale_elevation(Single.Parse(current_element_data.Manhole_Zu)), Single)
                bottom = CType(scale_elevation(previous_element_data.downstreamInvert()), Single)
                crown = CType(scale_elevation(previous_element_data.downstreamCrown()), Single)
                ' With an empty length, start_x is not advanced, and this pipe's shapes collapse
                ' onto the previous x.
                If previous_element_data.Sewer_Ls <> "" Then
                    start_x = starting_distance + Single.Parse(previous_element_data.Sewer_Ls)
                End If

                '###########################################################
                '### Sets up the manhole ###
                '###########################################################
                current_point = New PointF(start_x - 2, top)
                ' The ground line runs from the downstream manhole back to the upstream one.
                last_point = New PointF(starting_distance + 2, last_top)
                canvas(pen_path_array_index).Path.AddLine(current_point, last_point)

                pen_path_array_index += 1
                current_point = last_point
                current_value = last_crown

                ' The outline drops from the upstream ground to the upstream crown, follows the
                ' crown down the pipe, then rises to the downstream ground. This encloses the soil
                ' cover above the pipe.
                last_point = New PointF(starting_distance + 2, current_value)
                canvas(pen_path_array_index).Path.AddLine(current_point, last_point)

                current_point = last_point
                current_value = crown

                last_point = New PointF(start_x - 2, current_value)
                canvas(pen_path_array_index).Path.AddLine(current_point, last_point)

                current_point = last_point
                current_value = top

                last_point = New PointF(start_x - 2, current_value)
                canvas(pen_path_array_index).Path.AddLine(current_point, last_point)

                '###########################################################
                '############ Draws in the Sewer
                '###########################################################

                pen_path_array_index += 1
                ' The invert line runs from the upstream invert at the start of the pipe to the
                ' downstream invert at its end.
                current_point = New PointF(starting_distance, last_bottom)

                ' When the downstream node has no Parent, the pipe ends 2 ft short, matching the
                ' outfall's inset outline; otherwise it runs the full length to meet the next
                ' pipe.
                If current_element_data.Parent Is Nothing = True Then
                    last_point = New PointF(start_x - 2, bottom)
                Else
                    last_point = New PointF(start_x, bottom)
                End If

                ' From the second pipe onward, this adds a vertical joiner at the shared manhole.
                ' Example: a previous pipe ending at (300, 40) and this pipe starting at (300, 36)
                ' gives a step from 40 down to 36.
                If last_dist.X <> Single.MinValue Then
                    canvas(pen_path_array_index).Path.AddLine(last_dist, current_point) 'Fixes a gap between connected sewers
                End If

                canvas(pen_path_array_index).Path.AddLine(current_point, last_point)

                last_dist = last_point

                ' previous_element_data is advanced only while nodes remain, so each pipe is drawn
                ' exactly once.
                If m_profile_data_list.at_End = True Then
                    Exit While
                Else
                    previous_element_data = current_element_data
                End If
                m_profile_data_list.Goto_Next()
                current_element_data = Me.m_profile_data_list.Value
            End While
        End Sub

        ''' <summary>
        ''' Appends one blue dashed path tracing the hydraulic grade line from each pipe's upstream
        ''' value (Sewer_WU) to its downstream value (Sewer_WD). It also records the lowest and
        ''' highest values in feet in m_min_hgl and m_max_hgl.
        ''' </summary>
        Private Sub Draw_HGL(ByRef canvas() As penPathPair)


            ' These start at the opposite extremes, so the first comparison always replaces them.
            Me.m_min_hgl = Single.MaxValue
            Me.m_max_hgl = Single.MinValue

            Dim pen_path_array_index As Integer
            Dim start_x As Single = 0
            Dim last_top As Single
            Dim top As Single

            Dim current_point As PointF
            Dim last_point As PointF
            Dim last_dist As New PointF(Single.MinValue, Single.MinValue)


            Dim element As ManholeSewer
            Dim current_dist As Single

            pen_path_array_index = 0
            Me.m_profile_data_list.Goto_Head()
            ' Only one entry is added, after whatever Draw_Geometry produced, so the HGL is drawn
            ' over the geometry.
            If canvas Is Nothing = True Then
                pen_path_array_index = 0
                ReDim canvas(0)
            Else
                pen_path_array_index = canvas.Length
                ReDim Preserve canvas(pen_path_array_index)
            End If

            canvas(pen_path_array_index) = New penPathPair
            canvas(pen_path_array_index).Path = New GraphicsPath
            canvas(pen_path_array_index).Pen = New Pen(Color.Blue, 2.0)
            canvas(pen_path_array_index).Pen.DashStyle = Drawing2D.DashStyle.Dash

            element = Me.m_profile_data_list.Value
            current_dist = 0

            While 1 = 1

                ' The first pipe starts at 0. Each later pipe starts 4 ft past the previous line's
                ' end, which stopped 3 ft short, so it sits 1 ft beyond the previous pipe's
                ' nominal end. Example: lengths 300 and 200 give spans 0 to 297 and 301 to 498.
                If Me.m_profile_data_list.at_Head = True Then
                    start_x = current_dist
                Else
                    start_x = (current_dist + 4)
                End If

                If element.Sewer_Ls = "" Then
                    current_dist = start_x
                Else
                    ' The 3 ft trim keeps the grade line clear of the manhole outlines drawn by
                    ' Draw_Geometry.
                    current_dist = (start_x + Single.Parse(element.Sewer_Ls) - 3.0)
                End If

                last_top = CType(scale_elevation(element.Sewer_WU), Single)
                top = CType(scale_elevation(element.Sewer_WD), Single)
                current_point = New PointF(start_x, last_top)
                If last_dist.X <> Single.MinValue Then
                    canvas(pen_path_array_index).Path.AddLine(last_dist, current_point) 'Fixes a gap between connected sewers
                End If


                last_point = New PointF(current_dist, top)
                canvas(pen_path_array_index).Path.AddLine(current_point, last_point)

                ' If the next node has no Parent, it is the outfall and the last node in the list.
                ' The line is then carried 2 ft further to the outfall's own upstream HGL, for
                ' example from 498 to 500.
                If CType(element.Parent, ManholeSewer).Parent Is Nothing = True Then
                    current_point = last_point
                    top = CType(scale_elevation(CType(element.Parent, ManholeSewer).Sewer_WU), Single)
                    current_dist = current_dist + 2
                    last_point = New PointF(current_dist, top)
                    canvas(pen_path_array_index).Path.AddLine(current_point, last_point)
                Else
                    last_dist = last_point
                End If

                ' Scaled values are cast to Single and then unscaled, so the recorded feet can
                ' differ slightly from the source values.
                If Me.unscale_elevation(last_top) > Me.m_max_hgl Then
                    Me.m_max_hgl = Me.unscale_elevation(last_top)
                End If

                If Me.unscale_elevation(last_top) < Me.m_min_hgl Then
                    Me.m_min_hgl = Me.unscale_elevation(last_top)
                End If

                If Me.unscale_elevation(top) > Me.m_max_hgl Then
                    Me.m_max_hgl = Me.unscale_elevation(top)
                End If

                If Me.unscale_elevation(top) < Me.m_min_hgl Then
                    Me.m_min_hgl = Me.unscale_elevation(top)
                End If

                ' Advancing before the at_End test means the end node is never drawn as a pipe of
                ' its own; it only appears through the outfall extension above.
                Me.m_profile_data_list.Goto_Next()

                If Me.m_profile_data_list.at_End = True Then
                    Exit While
                Else
                    element = Me.m_profile_data_list.Value
                End If
            End While

        End Sub

        ''' <summary>
        ''' Mirrors Draw_HGL for the energy grade line. It appends one red dotted path from Sewer_EU
        ''' to Sewer_ED per pipe, and records the range in feet in m_min_egl and m_max_egl.
        ''' </summary>
        Private Sub Draw_EGL(ByRef canvas() As penPathPair)


            Me.m_min_egl = Single.MaxValue
            Me.m_max_egl = Single.MinValue


            Dim pen_path_array_index As Integer
            Dim start_x As Single = 0
            Dim last_top As Single
            Dim top As Single
            Dim current_point As PointF
            Dim last_point As PointF
            Dim last_dist As New PointF(Single.MinValue, Single.MinValue)

            Dim element As ManholeSewer
            Dim current_distance As Single

            pen_path_array_index = 0
            Me.m_profile_data_list.Goto_Head()

            If canvas Is Nothing = True Then
                pen_path_array_index = 0
                ReDim canvas(0)
            Else
                pen_path_array_index = canvas.Length
                ReDim Preserve canvas(pen_path_array_index)
            End If

            canvas(pen_path_array_index) = New penPathPair
            canvas(pen_path_array_index).Path = New GraphicsPath
            canvas(pen_path_array_index).Pen = New Pen(Color.Red, 2.0)
            canvas(pen_path_array_index).Pen.DashStyle = Drawing2D.DashStyle.Dot

            element = Me.m_profile_data_list.Value
            current_distance = 0
            While 1 = 1
                ' x positions follow the same 4 ft gap and 3 ft trim as Draw_HGL, so the two lines
                ' stay aligned pipe for pipe.
                If Me.m_profile_data_list.at_Head = True Then
                    start_x = current_distance
                Else
                    start_x = (current_distance + 4)
                End If

                If element.Sewer_Ls = "" Then
                    current_distance = start_x
                Else
                    current_distance = (start_x + Single.Parse(element.Sewer_Ls) - 3.0)
                End If

                last_top = CType(scale_elevation(element.Sewer_EU), Single)
                top = CType(scale_elevation(element.Sewer_ED), Single)
                current_point = New PointF(start_x, last_top)
                If last_dist.X <> Single.MinValue Then
                    canvas(pen_path_array_index).Path.AddLine(last_dist, current_point) 'Fixes a gap between connected sewers
                End If

                last_point = New PointF(current_distance, top)
                canvas(pen_path_array_index).Path.AddLine(current_point, last_point)

                ' As in Draw_HGL, when the next node is the outfall, the line is extended 2 ft to
                ' that node's upstream EGL.
                If CType(element.Parent, ManholeSewer).Parent Is Nothing = True Then
                    current_point = last_point
                    top = CType(scale_elevation(CType(element.Parent, ManholeSewer).Sewer_EU), Single)
                    current_distance = current_distance + 2
                    last_point = New PointF(current_distance, top)
                    canvas(pen_path_array_index).Path.AddLine(current_point, last_point)
                Else
                    last_dist = last_point
                End If

                If Me.unscale_elevation(last_top) > Me.m_max_egl Then
                    Me.m_max_egl = Me.unscale_elevation(last_top)
                End If

                If Me.unscale_elevation(last_top) < Me.m_min_egl Then
                    Me.m_min_egl = Me.unscale_elevation(last_top)
                End If

                If Me.unscale_elevation(top) > Me.m_max_egl Then
                    Me.m_max_egl = Me.unscale_elevation(top)
                End If

                If Me.unscale_elevation(top) < Me.m_min_egl Then
                    Me.m_min_egl = Me.unscale_elevation(top)
                End If
                ' Here the joiner start is always updated. After an outfall extension, the loop
                ' ends on the next step, so the extra assignment draws nothing more.
                last_dist = last_point

                Me.m_profile_data_list.Goto_Next()

                If Me.m_profile_data_list.at_End = True Then
                    Exit While
                Else
                    element = Me.m_profile_data_list.Value
                End If
            End While

        End Sub

    End Class

#End Region

End Class
