Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Public Module Imaging_Tools

    ''' <summary>
    ''' Contrast_Style--for toggling whether or not, and how, to modify the image's gamma
    ''' </summary>
    ''' <remarks></remarks>
    Enum Contrast_Style
        ''' <summary>
        ''' The image should not be modified
        ''' </summary>
        ''' <remarks></remarks>
        None
        ''' <summary>
        ''' The image should be greatly lightened
        ''' </summary>
        ''' <remarks></remarks>
        Lighten
        ''' <summary>
        ''' The image should be greatly darkened
        ''' </summary>
        ''' <remarks></remarks>
        Darken
    End Enum

    ''' <summary>
    ''' Filter syle - Mode for how the filters should be perceived
    ''' </summary>
    ''' <remarks></remarks>
    Enum Filter_Style
        ''' <summary>
        ''' The filters shall be excluded from the target operations (And only the target operations)
        ''' </summary>
        ''' <remarks></remarks>
        Exclude
        ''' <summary>
        ''' The filters shall be excluded from the target operations (and only the target operations), unless the 'color modification' (input) color matches the filter color. 
        ''' </summary>
        ''' <remarks>In which case the modified (return) color shall be used.</remarks>
        Modify
        ''' <summary>
        ''' The filters shall be ignored in all situations--the selected operation shall be applied to this color as if the filters didn't exist
        ''' </summary>
        ''' <remarks></remarks>
        Ignore
    End Enum

    ''' <summary>
    ''' Mirror style  - sets the way the image will be mirrored
    ''' </summary>
    ''' <remarks></remarks>
    Enum Mirror_Style
        ''' <summary>
        ''' The image is not mirrored
        ''' </summary>
        ''' <remarks></remarks>
        None
        ''' <summary>
        ''' The image is mirrored horizontally
        ''' </summary>
        ''' <remarks></remarks>
        Horizontal
        ''' <summary>
        '''  The image is mirrored vertically
        ''' </summary>
        ''' <remarks></remarks>
        Vertical
        ''' <summary>
        ''' The image is mirrored at a 45 degree angle
        ''' </summary>
        ''' <remarks></remarks>
        Angle
    End Enum

    Enum Rotate_Origin
        Upper_left
        Center
    End Enum

    Public Function Rotate_Bmp(ByRef tmp_bmp As Bitmap, Optional ByVal theta As Single = 90, Optional ByVal origin As Rotate_Origin = Rotate_Origin.Center) As Boolean
        Try
            Dim g As Graphics = Graphics.FromImage(tmp_bmp)
            Dim pnt As PointF
            Dim mtrx As New Drawing2D.Matrix
            If origin = Rotate_Origin.Center Then
                ' The center is rounded to whole pixels. Example: a width of 101 gives 50 after
                ' CInt's round-half-to-even.
                pnt = New PointF(CInt(tmp_bmp.Width / 2), CInt(tmp_bmp.Height / 2))
            Else
                pnt = New PointF(0, 0)
            End If
            mtrx.RotateAt(theta, pnt)
            ' The picture is drawn back onto its own bitmap through the rotation, and what it
            ' leaves uncovered is cleared.
            Dim unrotated As New Bitmap(tmp_bmp)
            g.Clear(Color.Transparent)
            g.Transform = mtrx
            g.DrawImage(unrotated, 0, 0)
            unrotated.Dispose()
            g.Flush()
            g.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Mirror_Bmp(ByRef source_bmp As Bitmap, Optional ByVal Style As Mirror_Style = Mirror_Style.None, Optional ByVal angle As Single = 0) As Boolean
        Try
            ' This check relies on enum declaration order. None, Horizontal and Vertical pass, and
            ' any value declared after Vertical returns False here.
            If Not (Style <= Mirror_Style.Vertical) Then Return False
            If Style = Mirror_Style.None Then
                Return True
            ElseIf Style = Mirror_Style.Horizontal Then 'flip the image horizontally
                'slow, sure bet; pixels are read from a copy, so none is overwritten before it is read
                Dim unmirrored As New Bitmap(source_bmp)
                For h = 0 To source_bmp.Width - 1
                    For v = 0 To source_bmp.Height - 1
                        source_bmp.SetPixel(h, v, unmirrored.GetPixel(source_bmp.Width - 1 - h, v))
                    Next
                Next
                unmirrored.Dispose()
            ElseIf Style = Mirror_Style.Vertical Then 'flip the image vertically
                'slow, sure bet; pixels are read from a copy, so none is overwritten before it is read
                Dim unmirrored As New Bitmap(source_bmp)
                For v = 0 To source_bmp.Height - 1
                    For h = 0 To source_bmp.Width - 1
                        source_bmp.SetPixel(h, v, unmirrored.GetPixel(h, source_bmp.Height - 1 - v))
                    Next
                Next
                unmirrored.Dispose()
            ElseIf Style = Mirror_Style.Angle Then 'flip the image at an angle
                'source_bmp is too small to hold the entire image now
                'Create a new bmp, fill in the mirror, then rotate it back to source's orientation
                Dim ImageLength As Integer = Math.Ceiling(Math.Sqrt(source_bmp.Width ^ 2 + source_bmp.Height ^ 2))
                Dim GapH As Integer = (ImageLength - source_bmp.Width) / 2 'gap needed to horizontally center old image
                Dim GapV As Integer = (ImageLength - source_bmp.Height) / 2 'gap needed to vertically center old image
                Dim new_BMP As New Bitmap(ImageLength, ImageLength)
                'First draw the image into the center
                For h = 0 To source_bmp.Width - 1
                    For v = 0 To source_bmp.Height - 1
                        new_BMP.SetPixel(h + GapH, v + GapV, source_bmp.GetPixel(h, v))
                    Next
                Next
                'Get the angle in reference to a vertical axis-- the rotation code starts from a vertical axis
                While angle < 0 Or angle > 360
                    If angle < 0 Then
                        angle += 360
                    ElseIf angle > 360 Then
                        angle -= 360
                    End If
                End While
                Dim rotate_angle As Single
                ' Example: 30 degrees gives a rotation of 150, and 200 degrees gives 160.
                If angle <= 180 Then
                    rotate_angle = 180 - angle
                ElseIf angle <= 360 Then
                    rotate_angle = 360 - angle
                End If
                'Restore the image's original orientation
                Rotate_Bmp(new_BMP, rotate_angle) 'rotate the small image so that its extremes touch the bitmap's edges
                Mirror_Bmp(new_BMP, Mirror_Style.Vertical) 'flip the upper & lower halves
                'Copy the updated image back into the center of source_bmp
                For h = 0 To source_bmp.Width - 1
                    For v = 0 To source_bmp.Height - 1
                        source_bmp.SetPixel(h, v, new_BMP.GetPixel(h + GapH, v + GapV))
                    Next
                Next
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Alter the image's contrast (or some gamma-like effect)
    ''' </summary>
    ''' <param name="tmp_bmp">Image to alter</param>
    ''' <param name="percent">Percentage of gamma removal</param>
    ''' <param name="bg_ARGB">Alpha-Red-Green-Blue value with which to alter the images contrast; Darken mixes towards black at its alpha</param>
    ''' <param name="method">Style of change, as set by Contrast_Style</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Contrast(ByRef tmp_bmp As Bitmap, ByVal percent As Integer, Optional ByVal bg_ARGB As Integer = &HFFFFFFFF, Optional ByVal method As Contrast_Style = Contrast_Style.Lighten) As Boolean
        Try
            ' A percent outside 0 to 100 leaves the image unchanged but still returns True.
            If method = Contrast_Style.None Then Return True
            If 0 <= percent And percent <= 100 Then
                Dim bg As Color = Color.FromArgb(bg_ARGB)
                If method = Contrast_Style.Darken Then bg = Color.FromArgb(bg.A, Color.Black)
                Dim tmp_color As Color
                Dim alpha As Double = (100 - percent) / 100
                For x = 0 To tmp_bmp.Width - 1
                    For y = 0 To tmp_bmp.Height - 1
                        tmp_color = tmp_bmp.GetPixel(x, y)
                        Call Transform(tmp_color, percent, bg)
                        tmp_bmp.SetPixel(x, y, tmp_color)
                    Next y
                Next x
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Transform all the pixels of an image by aritrary (positive or negative) values
    ''' </summary>
    ''' <param name="tmp_bmp">The image to modifiy</param>
    ''' <param name="A_trans">The alpha offset</param>
    ''' <param name="R_trans">The red offset</param>
    ''' <param name="G_trans">The green offset</param>
    ''' <param name="B_trans">The blue offset</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Transform(ByRef tmp_bmp As Bitmap, ByVal A_trans As Integer, ByVal R_trans As Integer, _
                              ByVal G_trans As Integer, ByVal B_trans As Integer) As Boolean
        For x As Integer = 0 To tmp_bmp.Width - 1
            For y As Integer = 0 To tmp_bmp.Height - 1
                Dim tmp_color As Color = tmp_bmp.GetPixel(x, y)
                Transform(tmp_color, A_trans, R_trans, G_trans, B_trans)
                tmp_bmp.SetPixel(x, y, tmp_color)
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Transfrom all the color values of the image by arbitrary (positive or negative) values
    ''' </summary>
    ''' <param name="tmp_color">The based color value</param>
    ''' <param name="A_trans">The alpha offset</param>
    ''' <param name="R_trans">The red offset</param>
    ''' <param name="G_trans">The green offset</param>
    ''' <param name="B_trans">The blue offset</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Transform(ByRef tmp_color As Color, ByVal A_trans As Integer, ByVal R_trans As Integer, _
                              ByVal G_trans As Integer, ByVal B_trans As Integer) As Boolean
        Try
            ' Offsets are subtracted, so positive values darken and negative ones lighten. Each
            ' channel is clamped before Color.FromArgb, which throws on values outside 0 to 255.
            Dim A As Integer = tmp_color.A - A_trans
            A = Check_byte_overflow(A)
            Dim R As Integer = tmp_color.R - R_trans
            R = Check_byte_overflow(R)
            Dim G As Integer = tmp_color.G - G_trans
            G = Check_byte_overflow(G)
            Dim B As Integer = tmp_color.B - B_trans
            B = Check_byte_overflow(B)
            tmp_color = Color.FromArgb(A, R, G, B)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Transform a color by the specified percentage gamma
    ''' </summary>
    ''' <param name="tmp_color">Color to alter</param>
    ''' <param name="percentage">Percentage of gamma removal</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Transform(ByRef tmp_color As Color, ByVal percentage As Double, ByVal mix_color As Color) As Boolean
        Try
            ' Each offset is the distance to mix_color scaled by (100 - percentage) / 100, and
            ' Transform subtracts it. Example: channel 200, mix 255 and 40 percent give offset
            ' -33, so the result is 233. 100 percent leaves the color unchanged and 0 percent
            ' gives mix_color.
            Dim A_trans As Integer = (CInt(tmp_color.A) - mix_color.A) * (100 - percentage) / 100
            Dim R_trans As Integer = (CInt(tmp_color.R) - mix_color.R) * (100 - percentage) / 100
            Dim G_trans As Integer = (CInt(tmp_color.G) - mix_color.G) * (100 - percentage) / 100
            Dim B_trans As Integer = (CInt(tmp_color.B) - mix_color.B) * (100 - percentage) / 100
            Return Transform(tmp_color, A_trans, R_trans, G_trans, B_trans)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Limit a value to the range of a byte
    ''' </summary>
    ''' <param name="old_value">The value to correct</param>
    ''' <remarks></remarks>
    Public Function Check_byte_overflow(ByVal old_value As Integer) As Integer
        ' Example: 300 becomes 255, -5 becomes 0, and 128 is unchanged.
        If old_value > 255 Then
            Return 255
        ElseIf old_value < 0 Then
            Return 0
        Else
            Return old_value
        End If
    End Function

    ''' <summary>
    ''' Perforate  - "distress" an image by inserting (transparent) holes into it
    ''' </summary>
    ''' <param name="tmp_bmp">Image to modify</param>
    ''' <param name="Spacing">Spacing between each hole</param>
    ''' <param name="bg_ARGB">Color of the holes</param>
    ''' <returns></returns>
    ''' <remarks>It's a good idea to set the color to black or white, else you could see some undersirable results.</remarks>
    Public Function Perforate(ByRef tmp_bmp As Bitmap, ByVal Spacing As Integer, Optional ByVal bg_ARGB As Integer = &HFFFFFFFF) As Boolean
        Try
            ' Spacing must be under half the width, or nothing is drawn and True is returned. A
            ' Spacing of 0 raises a divide-by-zero in Mod and returns False.
            If Spacing < tmp_bmp.Width / 2 Then
                For x = 0 To tmp_bmp.Width - 1
                    ' Each column starts one row lower than the last, wrapping at Spacing.
                    ' Example: Spacing 4 marks rows 0, 4, 8 in column 0 and rows 1, 5, 9 in column
                    ' 1, forming diagonal lines.
                    For y = x Mod Spacing To tmp_bmp.Height - 1 Step Spacing
                        tmp_bmp.SetPixel(x, y, Color.FromArgb(bg_ARGB))
                    Next y
                Next x
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function WithinBounds(ByVal TestColor As Color, ByVal midColor As Color, _
       ByVal A_tol As Integer, ByVal R_tol As Integer, ByVal G_tol As Integer, ByVal B_tol As Integer) As Boolean
        Try
            'Collect some information about the filter color
            Dim ub(3) As Integer
            Dim lb(3) As Integer
            Dim colorAB(3) As Integer
            Dim colorAI(3) As Integer
            colorAI(0) = TestColor.B
            colorAI(1) = TestColor.G
            colorAI(2) = TestColor.R
            colorAI(3) = TestColor.A
            colorAB(0) = midColor.B
            colorAB(1) = midColor.G
            colorAB(2) = midColor.R
            colorAB(3) = midColor.A

            'Prepare the tolerance values
            If A_tol < 0 Then
                A_tol = 0
            ElseIf A_tol > 255 Then
                A_tol = 255
            End If
            If R_tol < 0 Then
                R_tol = 0
            ElseIf R_tol > 255 Then
                R_tol = 255
            End If
            If G_tol < 0 Then
                G_tol = 0
            ElseIf G_tol > 255 Then
                G_tol = 255
            End If
            If B_tol < 0 Then
                B_tol = 0
            ElseIf B_tol > 255 Then
                B_tol = 255
            End If

            'Set the bounds in which the filter can exist 
            Dim tmp_bound As Integer
            ' Upper bounds are capped at 255. A lower bound that would go negative is left at the
            ' array default of 0. Example: R 10 with tolerance 20 accepts 0 to 30 inclusive.
            tmp_bound = colorAB(0) + B_tol
            If tmp_bound <= 255 Then ub(0) = tmp_bound Else ub(0) = 255
            tmp_bound = colorAB(0) - B_tol
            If tmp_bound >= 0 Then lb(0) = tmp_bound

            tmp_bound = colorAB(1) + G_tol
            If tmp_bound <= 255 Then ub(1) = tmp_bound Else ub(1) = 255
            tmp_bound = colorAB(1) - G_tol
            If tmp_bound >= 0 Then lb(1) = tmp_bound

            tmp_bound = colorAB(2) + R_tol
            If tmp_bound <= 255 Then ub(2) = tmp_bound Else ub(2) = 255
            tmp_bound = colorAB(2) - R_tol
            If tmp_bound >= 0 Then lb(2) = tmp_bound

            tmp_bound = colorAB(3) + A_tol
            If tmp_bound <= 255 Then ub(3) = tmp_bound Else ub(3) = 255
            tmp_bound = colorAB(3) - A_tol
            If tmp_bound >= 0 Then lb(3) = tmp_bound

            'Run the test
            For i As Integer = 0 To 3
                ' A single channel outside its range rejects the whole color.
                If colorAI(i) < lb(i) Or colorAI(i) > ub(i) Then
                    Return False
                End If
            Next i
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ToMonochrome(ByVal tmp_Color As Color, Optional ByVal A_mult As Single = 1, Optional ByVal R_mult As Single = 1, Optional ByVal G_mult As Single = 1, Optional ByVal B_mult As Single = 1) As Color
        Dim N As Integer
        ' The weights are divided by their sum, so any positive weights give a gray level between
        ' 0 and 255. Example: weights 0.3, 0.59 and 0.11 on (100, 200, 50) give N = 154.
        Dim mult_sum As Single = R_mult + G_mult + B_mult
        ' Only the alpha multiplier is clamped to 0 to 1; the color weights are used as given.
        If A_mult > 1 Then
            A_mult = 1
        ElseIf A_mult < 0 Then
            A_mult = 0
        End If
        N = tmp_Color.R * R_mult / mult_sum + tmp_Color.G * G_mult / mult_sum + tmp_Color.B * B_mult / mult_sum
        ToMonochrome = Color.FromArgb(A_mult * tmp_Color.A, N, N, N)
    End Function

    Public Function Grayscale(ByRef tmp_bmp As Bitmap) As Boolean
        Try
            ' Passing Ignore means the filter array is never read, so Nothing is accepted here.
            Return Grayscale(tmp_bmp, Nothing, Filter_Style.Ignore)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Grayscale(ByRef tmp_bmp As Bitmap, ByRef Exclude_filters As Color(), Optional ByVal FilterStyle As Filter_Style = Filter_Style.Exclude, _
                             Optional ByVal A_tol As Integer = 0, Optional ByVal R_tol As Integer = 0, _
                             Optional ByVal G_tol As Integer = 0, Optional ByVal B_tol As Integer = 0) As Boolean
        Try
            Dim tmp_col As Color
            Dim insensitive As Boolean = False
            For h = 0 To tmp_bmp.Width - 1
                For v = 0 To tmp_bmp.Height - 1
                    tmp_col = tmp_bmp.GetPixel(h, v) 'Get the image's color

                    ' Under Ignore every pixel is converted. Under Exclude a pixel starts as
                    ' converted, and under Modify it starts as kept. Each matching filter flips
                    ' that choice, so a pixel matching two filters ends where it began.
                    If Not FilterStyle = Filter_Style.Exclude And Not FilterStyle = Filter_Style.Modify Then
                        'Judge if the filters need not be checked (And the entire image is to be modified)
                        insensitive = True
                    Else
                        If FilterStyle = Filter_Style.Exclude Then
                            'The filters need not be counted toward the target  (Invert the return of the below code)
                            insensitive = True
                        Else
                            insensitive = False
                        End If


                        ' With no filters, Exclude converts the whole image and Modify converts
                        ' nothing.
                        If Not Exclude_filters Is Nothing Then 'If there are filters
                            'Check whether the image's color does not match a filter
                            'If so, no need to count it toward what is trying to be filtered
                            For f As Integer = 0 To Exclude_filters.Length - 1
                                If WithinBounds(tmp_col, Exclude_filters(f), A_tol, R_tol, G_tol, B_tol) Then
                                    insensitive = Not insensitive
                                End If 'If tmp_col is within filtering range
                            Next f
                        End If 'If there are filters
                    End If
                    If insensitive Then
                        ' The 0.3, 0.59 and 0.11 weights sum to 1. Alpha is kept because A_mult is
                        ' left at its default of 1.
                        tmp_bmp.SetPixel(h, v, ToMonochrome(tmp_col, , 0.3, 0.59, 0.11))
                    End If
                Next v
            Next h
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Replace(ByRef tmp_bmp As Bitmap, ByRef input_colors As Color(), ByRef output_colors As Color(), _
                             Optional ByVal A_tol As Integer = 0, Optional ByVal R_tol As Integer = 0, _
                             Optional ByVal G_tol As Integer = 0, Optional ByVal B_tol As Integer = 0) As Boolean
        Try
            Dim last_index As Integer
            Dim tmp_col As Color
            ' If either array is Nothing, the function returns False and the image is unchanged.
            If input_colors Is Nothing = False And output_colors Is Nothing = False Then
                ' Colors are paired by index. Extra entries in the longer array are ignored, and
                ' two empty arrays return True without touching the image.
                If input_colors.Length > output_colors.Length Then
                    last_index = output_colors.Length - 1
                Else
                    last_index = input_colors.Length - 1
                End If
                For h = 0 To tmp_bmp.Width - 1
                    For v = 0 To tmp_bmp.Height - 1
                        tmp_col = tmp_bmp.GetPixel(h, v) 'Get the image's color

                        'Check whether the image's color matches an input color
                        'If so, print the matching output color
                        For i As Integer = 0 To last_index
                            If WithinBounds(tmp_col, input_colors(i), A_tol, R_tol, G_tol, B_tol) Then
                                tmp_bmp.SetPixel(h, v, output_colors(i))
                            End If 'If tmp_col is within filtering range
                        Next i

                    Next v
                Next h
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Save metadata in a stream
    ''' </summary>
    ''' <param name="data">The data to save in the image</param>
    ''' <param name="path">The path the image is saved to</param>
    ''' <param name="tmp_bmp">The image to save</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveMetadata(ByRef tmp_bmp As Bitmap, ByVal path As String, ByVal data As String()) As Boolean
        Dim prop_Items() As PropertyItem
        Try
            If path <> "" AndAlso data IsNot Nothing Then
                prop_Items = tmp_bmp.PropertyItems
                Dim propItem As PropertyItem
                ' PropertyItem cannot be constructed directly, so an existing item on the image is
                ' reused. An image with no property items returns False.
                If prop_Items.Length = 0 Then
                    Return False
                Else
                    propItem = prop_Items(0)
                End If

                ' data(0) is never stored. Tag 269 holds data(1) alone, and tag 270 holds data(1)
                ' onward joined by "|". Example: {"x","a","b","c"} gives "a" and "a|b|c". Fewer
                ' than two entries throws and returns False.
                Dim concatenated As String = data(1)
                propItem.Id = 269
                ' Type 2 is the EXIF/TIFF ASCII type, and ids 269 and 270 are the document-name
                ' and image-description tags.
                propItem.Type = 2
                propItem.Value = CharToByte(concatenated.ToCharArray)
                propItem.Len = concatenated.Length
                ' The text is reset so that tag 270 repeats the entry already held alone in 269.
                concatenated = data(1)
                For i As Integer = 2 To data.Length - 1
                    concatenated &= "|" & data(i)
                Next i
                propItem.Id = 270
                propItem.Type = 2
                propItem.Value = CharToByte(concatenated.ToCharArray)
                propItem.Len = concatenated.Length
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Load metadata from an image
    ''' </summary>
    ''' <param name="tmp_bmp">The image to read from</param>
    ''' <param name="data">The data read from the image</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadMetadata(ByRef tmp_bmp As Bitmap, ByRef data As String()) As Bitmap
        Dim prop_Item As PropertyItem
        Dim tmp_str As String
        Try
            If tmp_bmp IsNot Nothing Then 'If the image is to be processed
                If Array.IndexOf(tmp_bmp.PropertyIdList, 270) >= 0 Then 'If the concatenated data are available
                    'Get the concatenated data
                    prop_Item = tmp_bmp.GetPropertyItem(270)
                    tmp_str = New String(ByteToChar(prop_Item.Value))
                    'Add the concatenated data to the return array
                    data = tmp_str.Split("|"c)
                End If 'If concatenated data is found

                ' Tag 269's text is inserted ahead of the split 270 entries. If 270 is absent, it
                ' is added to whatever array the caller passed in. If that array is Nothing, the
                ' call throws and Nothing is returned.
                If Array.IndexOf(tmp_bmp.PropertyIdList, 269) >= 0 Then 'If the stating (secondary) metadata is available
                    'Make room for this metadata in the rest of the array
                    ReDim Preserve data(data.Length)
                    ' Entries are shifted from the end backwards so none is overwritten before it
                    ' has been moved.
                    For i As Integer = data.Length - 2 To 0 Step -1
                        data(i + 1) = data(i)
                    Next i
                    prop_Item = tmp_bmp.GetPropertyItem(269)
                    'Add the starting data to the return array, at the start of the existing array
                    data(0) = New String(ByteToChar(prop_Item.Value))
                End If 'If secondary metadata is found

                Return tmp_bmp
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Load metadata from an image file
    ''' </summary>
    ''' <param name="path">The path of the image to read from</param>
    ''' <param name="data">The data read from the image</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadMetadata(ByVal path As String, ByRef data As String()) As Bitmap
        Try
            ' A missing file returns Nothing rather than throwing.
            If IO.File.Exists(path) Then
                Dim tmp_Bitmap As New Bitmap(path)
                Return LoadMetadata(tmp_Bitmap, data)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Convert a character array into a byte array
    ''' </summary>
    ''' <param name="chars">The array to convert</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CharToByte(ByVal chars As Char()) As Byte()
        If Not chars Is Nothing Then
            ' Each char becomes two bytes in BitConverter's machine byte order. Example: 3 chars
            ' give 6 bytes, and an empty array gives an empty byte array.
            Dim N_lst As Integer = 2 * chars.Length - 1
            Dim bytes(N_lst) As Byte
            For i As Integer = 0 To N_lst Step 2
                bytes(i) = BitConverter.GetBytes(chars(i / 2))(0)
                bytes(i + 1) = BitConverter.GetBytes(chars(i / 2))(1)
            Next i
            Return bytes
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Convert a byte array into a character array
    ''' </summary>
    ''' <param name="bytes">The array to convert</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ByteToChar(ByVal bytes As Byte()) As Char()
        If Not bytes Is Nothing Then
            ' Two bytes make one char, the reverse of CharToByte. An odd byte count throws on the
            ' last lone byte.
            Dim N_lst As Integer = bytes.Length \ 2 - 1
            Dim chars(N_lst) As Char
            For i As Integer = 0 To bytes.Length - 1 Step 2
                chars(i \ 2) = BitConverter.ToChar(bytes, i)
            Next i
            Return chars
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Embed a small image into a large image
    ''' </summary>
    ''' <param name="bitmap1">The large, destination file</param>
    ''' <param name="bitmap2">The small, embedding file</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Embed(ByRef bitmap1 As Bitmap, ByRef bitmap2 As Bitmap) As Bitmap
        Try
            'Try to ensure that the small file is full embedded
            If bitmap1.Width >= 2 * bitmap2.Width And bitmap1.Height >= 2 * bitmap2.Height Then

                ' Set the amount samples wich will be imbedded
                Dim x_new_port As Integer = bitmap1.Width + bitmap2.Width + 5
                Dim y_new_port As Integer = bitmap1.Height + bitmap2.Height + 5
                Dim x_per_sample As Integer = Int(bitmap1.Width / bitmap2.Width)
                Dim y_per_sample As Integer = Int(bitmap1.Height / bitmap2.Height)

                ' The canvas is a stretched copy of bitmap1 at the enlarged size, not bitmap1
                ' padded with blank margins.
                Dim bmp3 As New Bitmap(bitmap1, x_new_port, y_new_port)

                For y As Integer = 0 To bitmap2.Height - 1
                    ' Each row skips its first 0 to 2 hidden pixels using CInt(1.618 * y) Mod 3.
                    ' Both Extract functions use the same formula, so it must stay identical in
                    ' all three.
                    Dim offset As Integer = (CInt(1.618 * y) Mod 3)
                    For x As Integer = offset To bitmap2.Width - 1
                        bmp3.SetPixel(x * x_per_sample, y * y_per_sample, bitmap2.GetPixel(x, y))
                    Next x
                Next y
                Return bmp3
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Extract a small image from a dilated image
    ''' </summary>
    ''' <param name="bitmap1">The large file with which to extract a small file</param>
    ''' <param name="original_width">The width of the final, shrunk image</param>
    ''' <param name="original_height">The height of the final, shrunk image</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Extract_Small(ByRef bitmap1 As Bitmap, ByVal original_width As Integer, ByVal original_height As Integer) As Bitmap
        Try
            'Make sure the entire image can be extracted
            If bitmap1 Is Nothing = False Then

                ' Set the amount of samples which will be imbedded
                Dim x_new_port As Integer = bitmap1.Width - original_width - 5
                Dim y_new_port As Integer = bitmap1.Height - original_height - 5
                Dim x_per_sample As Integer = Int(x_new_port / original_width)
                Dim y_per_sample As Integer = Int(y_new_port / original_height)

                Dim bmp3 As New Bitmap(original_width, original_height)

                For y As Integer = 0 To original_height - 1
                    Dim offset As Integer = (CInt(1.618 * y) Mod 3)
                    For x As Integer = offset To original_width - 1
                        bmp3.SetPixel(x, y, bitmap1.GetPixel(x * x_per_sample, y * y_per_sample))
                    Next x
                Next y
                Return bmp3
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Extract a small image from a dilated image
    ''' </summary>
    ''' <param name="bitmap1">The large file with which to extract a small file</param>
    ''' <param name="original_width">The width of the final, extracted image</param>
    ''' <param name="original_height">The height of the final, extracted image</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Extract_Large(ByRef bitmap1 As Bitmap, ByVal original_width As Integer, ByVal original_height As Integer) As Bitmap
        Try

            ' Set the amount samples wich will be imbedded
            If bitmap1 Is Nothing = False Then
                Dim x_new_port As Integer = bitmap1.Width - original_width - 5
                Dim y_new_port As Integer = bitmap1.Height - original_height - 5
                Dim x_per_sample As Integer = Int(original_width / x_new_port)
                Dim y_per_sample As Integer = Int(original_height / y_new_port)

                Dim bmp3 As New Bitmap(bitmap1)


                ' Each embedded sample takes the colour of its right-hand neighbour, or of its left
                ' one at the end of a row.
                For y As Integer = 0 To y_new_port - 1
                    Dim semi_offset As Integer = (CInt(1.618 * y) Mod 3)
                    For x As Integer = semi_offset To x_new_port - 1
                        If x < x_new_port - 1 Then
                            bmp3.SetPixel(x * x_per_sample, y * y_per_sample, bitmap1.GetPixel(x * x_per_sample + 1, y * y_per_sample))
                        ElseIf x > 1 Then
                            bmp3.SetPixel(x * x_per_sample, y * y_per_sample, bitmap1.GetPixel(x * x_per_sample - 1, y * y_per_sample))
                        End If
                    Next x
                Next y

                ' The final image is always stretched to the requested size, whatever was sampled.
                Return New Bitmap(bmp3, original_width, original_height)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Embed an image inside another image
    ''' </summary>
    ''' <param name="location">Point on bitmap1 at which to place bitmap2</param>
    ''' <param name="bitmap1">The large, background image</param>
    ''' <param name="bitmap2">The small, edge image</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Merge(ByVal location As Point, ByRef bitmap1 As Bitmap, ByRef bitmap2 As Bitmap) As Bitmap
        'The edges of the bitmap2 must be transparent
        'In figuring out how to place the sprite directly over the background, I found this link to be helpful
        'http://www.codeproject.com/KB/graphics/smthsprites.aspx

        Dim sc, ds, bl As Integer
        For x As Integer = 0 To bitmap2.Width - 1
            If location.X + x < bitmap1.Width Then
                For y As Integer = 0 To bitmap2.Height - 1
                    If location.Y + y < bitmap1.Height Then
                        ' Fully opaque sprite pixels replace the background at the offset
                        ' location, and fully transparent ones are left untouched.
                        If bitmap2.GetPixel(x, y).A = 255 Then
                            bitmap1.SetPixel(x + location.X, y + location.Y, bitmap2.GetPixel(x, y))
                        ElseIf bitmap2.GetPixel(x, y).A <> 0 Then
                            sc = bitmap2.GetPixel(x, y).ToArgb
                            ds = bitmap1.GetPixel(x + location.X, y + location.Y).ToArgb

                            ' get the difference between the two colors and multiply it by the alpha
                            ' and divide by 255. This is the amount that color
                            ' needs to be changed, so add the difference to the original color

                            bl = sc - ds
                            bl = CDbl(bl) * bitmap2.GetPixel(x, y).A / 255
                            bl = ds + bl

                            bitmap1.SetPixel(x + location.X, y + location.Y, Color.FromArgb(bl))
                        End If 'If alpha = 255
                    End If
                Next y
            End If
        Next x
        Return bitmap1
    End Function

    ''' <summary>
    ''' Embed an image inside another image
    ''' </summary>
    ''' <param name="location">Point on bitmap1 at which to place bitmap2</param>
    ''' <param name="bitmap1">The large, background image</param>
    ''' <param name="bitmap2">The small, edge image</param>
    ''' <param name="tolerance">The amount of error to tolerate in judging whether the two bitmaps colors are the same</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Merge(ByVal location As Point, ByRef bitmap1 As Bitmap, ByRef bitmap2 As Bitmap, ByRef explicit_bg As Color, Optional ByVal tolerance As Integer = 0) As Bitmap
        'In figuring out how to place the sprite directly over the background, I found this link to be helpful
        'http://www.codeproject.com/KB/graphics/smthsprites.aspx

        ' This version of merge I developed so that you could specify a BG layer to ignore. This is for instance 
        ' when you want to put blue screens in pictures.

        Dim ic, ub, lb As Integer
        ' The tolerance applies to the packed 32-bit ARGB value, so small tolerances reach mostly
        ' into the blue byte. Example: opaque pure green &HFF00FF00 with tolerance 10 spans
        ' &HFF00FEF6 to &HFF00FF0A.
        ub = explicit_bg.ToArgb + tolerance
        lb = explicit_bg.ToArgb - tolerance
        ' Pixels past bitmap1's right or bottom edge are dropped, so a sprite can hang over the
        ' edge.
        For x As Integer = 0 To bitmap2.Width - 1
            If location.X + x < bitmap1.Width Then
                For y As Integer = 0 To bitmap2.Height - 1
                    If location.Y + y < bitmap1.Height Then
                        ic = bitmap2.GetPixel(x, y).ToArgb
                        ' Pixels inside the background range are skipped, leaving bitmap1 showing
                        ' through. All other pixels are copied opaque as they are.
                        If ic < lb Or ic > ub Then
                            bitmap1.SetPixel(x + location.X, y + location.Y, Color.FromArgb(ic))
                        End If
                    End If
                Next y
            End If
        Next x
        Return bitmap1
    End Function
End Module
