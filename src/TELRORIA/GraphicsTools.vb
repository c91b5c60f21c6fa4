Imports System.Drawing.Drawing2D

Public Module GraphicsTools

    ' Clipping outcode bits: which side of the viewport a point lies beyond.
    Public Enum ViewportPoints
        bottom = &H1
        top = &H2
        right = &H4
        left = &H8
    End Enum

#Region "Drawing Functions"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Draws the 3D Name on the screen.
    ''' </summary>
    ''' <param name="Element">Element to draw the name of.</param>
    ''' <param name="Label">Name to draw.</param>
    ''' <param name="LabelBrush">Brush to use when drawing the name.</param>
    ''' <param name="g">Graphics instance to draw on.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub DrawName( _
        ByVal Element As IFSAGUITwinPointObject, _
        ByVal Label As String, _
        ByVal LabelBrush As Brush, _
        ByVal g As Graphics)

        If Label Is Nothing Then Exit Sub

        Dim Angle As Single

        Dim WriteOnLine As Boolean

        Dim p As Drawing2D.GraphicsPath

        Dim sf As New StringFormat

        ' NoWrap keeps long labels on one line. NoClip stops them being cut at the layout box
        ' edge, which matters when the box is narrower than the text.
        sf.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        sf.Alignment = StringAlignment.Center

        Dim LabelLayoutSize As SizeF
        Dim LabelLayoutLocation As PointF
        Dim LabelLayoutRectangle As RectangleF

        Dim m As Drawing2D.Matrix

        'Determine the angle of the line.
        With Element

            'Determine the angle between the parent node and the current node.
            Angle = CSng(Math.Atan2(.ParentConnectPoint.Y - .ChildConnectPoint.Y, .ParentConnectPoint.X - .ChildConnectPoint.X))
            ' Atan2 gives -180 to 180 degrees for the direction from ChildConnectPoint to
            ' ParentConnectPoint. The next step maps negative values into 0 to 360.
            Angle = Angle * CSng(DegreeScaleFactor)

            'Atan2 returns neg angles between pi and 180.
            If Angle < 0 Then Angle = Angle + 360
            'Atan2 returns neg Y values as pos angles
            If Angle > 360 Then Angle = Angle - 360

            Dim LabelFont As Font = New Font(FontFamily.GenericSerif, 12, FontStyle.Regular, GraphicsUnit.Pixel)

            ' Measuring from a point gives the label's natural one-line width, with no width
            ' limit.
            LabelLayoutSize = g.MeasureString(Label, LabelFont, New PointF(0, 0), sf)

            'Determine if name should be written along the link.
            If LabelLayoutSize.Width > GetDistanceToPoint(.ChildConnectPoint, .ParentConnectPoint) Then
                WriteOnLine = True
            Else
                'Make the rectangle wide enough to fit on the line.
                LabelLayoutSize = New SizeF(GetDistanceToPoint(.ChildConnectPoint, .ParentConnectPoint), 12)
                WriteOnLine = False
            End If

            p = New Drawing2D.GraphicsPath

            m = New Drawing2D.Matrix

            'Use floating point coordinates
            LabelLayoutLocation = New PointF(.ChildConnectPoint.X, .ChildConnectPoint.Y)
            LabelLayoutRectangle = New RectangleF(LabelLayoutLocation, LabelLayoutSize)
            p.AddString(Label, LabelFont.FontFamily, CInt(LabelFont.Style), LabelFont.Size, LabelLayoutRectangle, sf)

            If WriteOnLine Then
                'Rotate the rectangle and move it to the correct location.

                If Angle < 180 Then
                    ' The label is wider than the link, so it is turned a quarter turn and, after
                    ' the later rotation to the link angle, runs across the link. Choosing 270 or
                    ' 90 by the link direction keeps the total rotation near level, so the text
                    ' stays upright.
                    m.RotateAt(270, .ChildConnectPoint)

                    ' Matrix.Translate prepends by default, so this shift is made in the unrotated
                    ' text frame before the quarter turn. Half the link length moves the text to
                    ' the link's midpoint.
                    m.Translate(6, GetDistanceToPoint(.ChildConnectPoint, .ParentConnectPoint) / 2)
                Else
                    m.RotateAt(90, .ChildConnectPoint)

                    m.Translate(6, -1 * GetDistanceToPoint(.ChildConnectPoint, .ParentConnectPoint) / 2)
                End If
            Else

                'Flip the text if it will play on the underside.
                If Angle > 90 And Angle < 270 Then
                    ' Between 90 and 270 degrees the later rotation would leave the text upside
                    ' down. A half turn here brings the total rotation back within a quarter turn
                    ' of level.
                    m.RotateAt(180, .ChildConnectPoint)

                    ' The half turn mirrors the text to the other side of ChildConnectPoint;
                    ' shifting by the link length keeps it over the link span.
                    m.Translate(-1 * GetDistanceToPoint(.ChildConnectPoint, .ParentConnectPoint), 6)
                Else
                    ' Moves the text 6 units off the line so it does not sit on it. That is half
                    ' the 12-unit layout height.
                    m.Translate(0, 6)

                End If

            End If

            p.Transform(m)

            ' The rotation to the link angle is applied as a separate transform so it always comes
            ' after the flip and offsets above. Putting it in the same matrix would change the
            ' order in which they apply.
            m.Reset()
            'Rotate the rectangle to the link angle.
            m.RotateAt(Angle, .ChildConnectPoint)
            p.Transform(m)

            g.FillPath(LabelBrush, p)

            m.Dispose()
            p.Dispose()
            LabelFont.Dispose()
            sf.Dispose()
        End With
    End Sub

#End Region

#Region "Geometry Functions"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the distance from one point to a target point.
    ''' </summary>
    ''' <param name="Point1">Base to use as origin (If Left compared to Right or top compared to bottom this parameter should be larger then Point2.</param>
    ''' <param name="Point2">Target to determine distance from (If Right compared to left or bottom compared to top this parameter should be larger then Point1.</param>
    ''' <returns>Floating point value.</returns>
    ''' <remarks>Round the result if the result is desired as an integer.</remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetDistanceToPoint( _
        ByVal Point1 As PointF, _
        ByVal Point2 As PointF) _
    As Single

        ' The differences are squared, so the order of the two points does not change the result.
        ' Example: (0,0) and (3,4) give 5.
        Return CSng(Math.Sqrt(Math.Pow(CSng(Point2.X - Point1.X), 2) + Math.Pow(CSng(Point2.Y - Point1.Y), 2)))

    End Function

    ''' <summary>Performs dot product between two vectors.</summary>
    ''' <param name="Line1Point1">End point of vector 1 to use as origin (For scalar interpretation this parameter should be closer to the origin).</param>
    ''' <param name="Line1Point2">End point of vector 1 to use as target (For scalar interpretation this parameter should be further from the origin).</param>
    ''' <param name="Line2Point1">End point of vector 2 to use as origin (For scalar interpretation this parameter should be closer to the origin).</param>
    ''' <param name="Line2Point2">End point of vector 2 to use as target (For scalar interpretation this parameter should be further from the origin).</param>
    ''' <returns>Values returned by this function are dependant on the order of the points passed as parameters.</returns>
    ''' <remarks>The dot product of two vectors yields a scalar value.</remarks>
    Public Function GetDotProduct( _
        ByVal Line1Point1 As PointF, _
        ByVal Line1Point2 As PointF, _
        ByVal Line2Point1 As PointF, _
        ByVal Line2Point2 As PointF) _
    As Single

        'AB is a vector from one point to the other
        Dim AB As PointF
        ' The result is (Line1Point2 - Line1Point1) dot (Line2Point2 - Line2Point1). Swapping the
        ' points of one pair flips the sign. Example: vectors (3,0) and (2,5) give 6.
        AB.X = Line1Point2.X - Line1Point1.X
        AB.Y = Line1Point2.Y - Line1Point1.Y

        Dim CD As PointF
        CD.X = Line2Point2.X - Line2Point1.X
        CD.Y = Line2Point2.Y - Line2Point1.Y

        'Dot product of two vectors yields a scalar.
        Return AB.X * CD.X + AB.Y * CD.Y

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the minimum distance between a line and a point (that may not be normal to the line).
    ''' </summary>
    ''' <param name="EndPoint1">End 1 of the line to test, Corresponds to "A".</param>
    ''' <param name="EndPoint2">End 2 of the line to test, Corresponds to "B".</param>
    ''' <param name="Target">Point in space to test, Corresponds to "C".</param>
    ''' <returns>Distance between the point in space and the line.</returns>
    ''' <remarks>Depends on GetDotProduct Function, GetDistanceToPoint Function.</remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetDistanceToLine( _
        ByVal EndPoint1 As PointF, _
        ByVal EndPoint2 As PointF, _
        ByVal Target As PointF) _
    As Single

        '************************************************************************************
        'Contains the function required to calculate the distance to any line
        ' A is the from end of the line
        ' B is the outer end of the line
        ' C is the target
        ' r = A.dot.AC/ |AB|^2
        ' (Ax, Ay + r * (Bx – Ax), Ay + r * (By – Ay)) is the point of closest point
        ' normalized to the length of the line 
        ' AB = r * |AB|
        '************************************************************************************

        Dim AB As Single
        Dim AC As Single
        Dim r As Single
        Dim ClosestPoint As PointF

        Try

            'Get the dot product of the line vector and the ac vector.
            AC = GetDotProduct(EndPoint1, EndPoint2, EndPoint1, Target)

            'Get the dot product of the line with itself.
            AB = GetDotProduct(EndPoint1, EndPoint2, EndPoint1, EndPoint2)

            'Cant have dot product of 0 in denominator.
            If AB = 0 Then Return GetDistanceToPoint(EndPoint1, Target)

            ' r is how far along AB the projection of the target falls, 0 at EndPoint1 and 1 at
            ' EndPoint2. Example: A=(0,0), B=(10,0), C=(4,3) gives AC=40, AB=100, r=0.4, closest
            ' point (4,0), distance 3.
            r = AC / AB

            If r > 1 Then
                'If AC/AB is greater than one then the point of 
                'closest point is beyond what is being measured.
                'Use the distance to point 2
                Return GetDistanceToPoint(EndPoint2, Target)

            ElseIf r < 0 Then
                'If AC/AB is less than zero then the point of 
                'closest point is beyond what is being measured
                'Use the distance to point 1
                Return GetDistanceToPoint(EndPoint1, Target)

            End If

            'Determine the point where the lines AC, AB are perpendicular.
            '  These two lines may not intersect so this extrapolated
            '  point will define the angle.
            '(Ax, Ay + r * (Bx – Ax), Ay + r * (By – Ay))
            ' X = A.X + r (B.X - A.X) 
            ' Y = A.Y + r (B.Y - A.Y)
            ClosestPoint.X = CInt(CSng(r * (EndPoint2.X - EndPoint1.X) + EndPoint1.X))
            ClosestPoint.Y = CInt(CSng(r * (EndPoint2.Y - EndPoint1.Y) + EndPoint1.Y))

            'Return the interpolated distance
            Return GetDistanceToPoint(Target, ClosestPoint)

        Finally

        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the distance between a point and a line, returning Nan (Not a Number) if the target is not in front of both points of the line.
    ''' This is depended on to determine the correct node to project onto when placing a node on a link.
    ''' </summary>
    ''' <param name="EndPoint1">End 1 of the line to test, Corresponds to "A".</param>
    ''' <param name="EndPoint2">End 2 of the line to test, Corresponds to "B".</param>
    ''' <param name="Target">Point in space to test, Corresponds to "C".</param>
    ''' <returns>Distance between the point in space and the line, NaN if the point is not in front of the ends.</returns>
    ''' <remarks>Depends on GetDotProduct Function, GetDistanceToPoint Function.</remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetDistanceToLineEdge( _
        ByVal EndPoint1 As PointF, _
        ByVal EndPoint2 As PointF, _
        ByVal Target As PointF) _
    As Single

        '************************************************************************************
        'Contains the function required to calculate the distance to any line
        ' A is the from end of the line
        ' B is the outer end of the line
        ' C is the target
        ' r = A.dot.AC/ |AB|^2
        ' (Ax, Ay + r * (Bx – Ax), Ay + r * (By – Ay)) is the point of closest point
        ' normalized to the length of the line 
        ' AB = r * |AB|
        '************************************************************************************

        Dim AB As Single
        Dim AC As Single
        Dim r As Single
        Dim ClosestPoint As PointF

        Try

            'Get the dot product of the line vector and the ac vector.
            AC = GetDotProduct(EndPoint1, EndPoint2, EndPoint1, Target)

            'Get the dot product of the line with itself.
            AB = GetDotProduct(EndPoint1, EndPoint2, EndPoint1, EndPoint2)

            'Cant have dot product of 0 in denominator.
            If AB = 0 Then Return GetDistanceToPoint(EndPoint1, Target)

            ' A zero-length line never reaches here; it returns the distance to EndPoint1 above
            ' and never NaN.
            r = AC / AB

            ' Endpoints count as in front, so r of exactly 0 or 1 still gives a distance. NaN
            ' compares false with everything, so callers must test the result with Single.IsNaN
            ' rather than a comparison.
            If r > 1 OrElse r < 0 Then
                Return CSng(Single.NaN)

            End If

            'Determine the point where the lines AC, AB are perpendicular.
            '  These two lines may not intersect so this extrapolated
            '  point will define the angle.
            '(Ax, Ay + r * (Bx – Ax), Ay + r * (By – Ay))
            ' X = A.X + r (B.X - A.X) 
            ' Y = A.Y + r (B.Y - A.Y)
            ClosestPoint.X = CInt(CSng(r * (EndPoint2.X - EndPoint1.X) + EndPoint1.X))
            ClosestPoint.Y = CInt(CSng(r * (EndPoint2.Y - EndPoint1.Y) + EndPoint1.Y))

            'Return the interpolated distance
            Return GetDistanceToPoint(Target, ClosestPoint)

        Finally

        End Try

    End Function

#End Region

    ''' <summary>
    ''' The image format that a saved picture's extension names; PNG for any other extension.
    ''' </summary>
    Public Function ExportFormat(ByVal filename As String) As System.Drawing.Imaging.ImageFormat
        Select Case IO.Path.GetExtension(filename).ToLower()
            Case ".bmp" : Return System.Drawing.Imaging.ImageFormat.Bmp
            Case ".jpg" : Return System.Drawing.Imaging.ImageFormat.Jpeg
            Case ".gif" : Return System.Drawing.Imaging.ImageFormat.Gif
            Case ".tif" : Return System.Drawing.Imaging.ImageFormat.Tiff
            Case Else : Return System.Drawing.Imaging.ImageFormat.Png
        End Select
    End Function

End Module
