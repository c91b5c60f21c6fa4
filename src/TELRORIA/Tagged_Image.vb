' Holds the settings for one image overlay on a map and turns them into a bitmap that is scaled
' and can be captioned, grayscaled or lightened. The shared functions take the instance ByRef.
' Draw_Image calls Update_Image when the settings are stale, and Update_Image loads the file,
' sizes it from Screen_Height and Aspect, then runs draw_caption and the ImagingNET filters in
' that order. Is_Visible maps the overlay rectangle into screen space and tests it against a
' target area. The loaded bitmap belongs to the instance and is disposed when it is reloaded, when
' the overlay is disabled and when Clear runs.
Imports System.Drawing.Drawing2D

''' <summary>
''' Image overlay drawn onto the map canvas. Setters for drawing inputs stamp last_change, and
''' Draw_Image reloads the bitmap whenever last_update is not newer than it. Disabling stamps it,
''' since it frees the bitmap; Key, enabling, Use_Custom_Ratio and Aspect do not.
''' </summary>
<SerializableAttribute()> Public Class tagged_image


    ''' <summary>
    ''' Off skips caption drawing; each other value selects a placement branch in draw_caption, and
    ''' the Cap_Loc setter replaces undefined values with Off.
    ''' </summary>
    Public Enum Caption_Location
        Off = 0
        Top = 1
        Bottom = 2
        Center = 3
        Left = 4
        Right = 5
    End Enum

    ''' <summary>
    ''' Clear resets every drawing field but leaves m_aspect, the custom-ratio flag and both
    ''' timestamps at their defaults of zero. Because last_update equals last_change (0 &lt;= 0),
    ''' the first Draw_Image after enabling always reloads.
    ''' </summary>
    Public Sub New()
        m_key = "tgimg0"
        Clear(Me)
    End Sub

    Protected m_key As String
    Public Property Key() As String
        Get
            Return m_key
        End Get
        Set(ByVal value As String)
            m_key = value
        End Set
    End Property

    ''' <summary>
    ''' opacity is clamped to 0..100, so this is true for any value below 100; for example, an
    ''' opacity of 60 gives True, and Update_Image then runs the Contrast lighten pass.
    ''' </summary>
    Public ReadOnly Property use_lighten As Boolean
        Get
            If Me.opacity <> 100 Then
                Return True
            End If
            Return False
        End Get
    End Property
    Protected m_draw_grayscale As Boolean
    Public Property draw_grayscale() As Boolean
        Get
            Return m_draw_grayscale
        End Get
        Set(ByVal value As Boolean)
            ' The value is compared before it is stored, so setting the same value again does not
            ' stamp last_change and does not force a reload.
            If value <> Me.m_draw_grayscale Then
                last_change = DateTime.Now.Ticks
            End If
            m_draw_grayscale = value
        End Set
    End Property

    Protected m_enabled As Boolean
    Public Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
        Set(ByVal value As Boolean)
            ' Disabling always frees the bitmap, and the reference is dropped even if Dispose
            ' throws. Enabling loads nothing until the next Update_Image, which the stamp asks for.
            If value = False Then
                Try
                    If m_loaded_image IsNot Nothing Then
                        m_loaded_image.Dispose()
                        m_loaded_image = Nothing
                    End If
                Catch ex As Exception
                    m_loaded_image = Nothing
                End Try
                last_change = DateTime.Now.Ticks
                m_enabled = value
            Else
                m_enabled = value
            End If
        End Set
    End Property
    Protected m_uses_custom_aspect As Boolean
    Public Property Use_Custom_Ratio As Boolean
        Get
            Return m_uses_custom_aspect
        End Get
        Set(ByVal value As Boolean)
            m_uses_custom_aspect = value
        End Set
    End Property

    ''' <summary>
    ''' Both values are tick counts from DateTime.Now. Draw_Image reloads while last_update &lt;=
    ''' last_change, and Update_Image writes last_update last so that the settings count as applied.
    ''' </summary>
    Protected last_change, last_update As Int64
    Protected m_image As String
    Public Property filename() As String
        Get
            Return m_image
        End Get
        Set(ByVal value As String)
            If value <> m_image Then
                Me.last_change = DateTime.Now.Ticks
            End If
            m_image = value
        End Set
    End Property

    ''' <summary>
    ''' Image returns this same object, which is disposed on reload, on disable and in Clear, so a
    ''' caller that keeps the reference can be left holding a disposed bitmap.
    ''' </summary>
    Protected m_loaded_image As Bitmap
    Public ReadOnly Property Image As Bitmap
        Get
            Return m_loaded_image
        End Get
    End Property

    ''' <summary>
    ''' One Rectangle holds both the overlay's map position (X, Y) and its pixel size. Each Screen_
    ''' property edits one field of it and stamps a change only when that field differs.
    ''' </summary>
    Protected m_size As Rectangle
    Public Property Screen_X() As Integer
        Get
            Return m_size.X
        End Get
        Set(ByVal value As Integer)
            If value <> m_size.X Then
                last_change = DateTime.Now.Ticks
            End If
            m_size.X = value
        End Set
    End Property
    Public Property Screen_Y() As Integer
        Get
            Return m_size.Y
        End Get
        Set(ByVal value As Integer)
            If value <> m_size.Y Then
                last_change = DateTime.Now.Ticks
            End If
            m_size.Y = value
        End Set
    End Property
    Public Property Screen_Width() As Integer
        Get
            Return m_size.Width
        End Get
        Set(ByVal value As Integer)
            If value <> m_size.Width Then
                last_change = DateTime.Now.Ticks
            End If
            m_size.Width = value
        End Set
    End Property
    Public Property Screen_Height() As Integer
        Get
            Return m_size.Height
        End Get
        Set(ByVal value As Integer)
            If value <> m_size.Height Then
                last_change = DateTime.Now.Ticks
            End If
            m_size.Height = value
        End Set
    End Property

    Protected m_caption As String
    Public Property Caption() As String
        Get
            Return m_caption
        End Get
        Set(ByVal value As String)
            If value <> m_caption Then
                last_change = DateTime.Now.Ticks
            End If
            m_caption = value
        End Set
    End Property
    Protected m_captionlocation As Caption_Location
    Public Property Cap_Loc() As Caption_Location
        Get
            Return m_captionlocation
        End Get
        Set(ByVal value As Caption_Location)
            If value <> m_captionlocation Then
                last_change = DateTime.Now.Ticks
            End If
            ' The change is stamped before validation, so an undefined value still triggers a
            ' reload; for example, CType(9, Caption_Location) is stored as Off.
            If [Enum].IsDefined(GetType(Caption_Location), value) Then
                m_captionlocation = value
            Else
                m_captionlocation = Caption_Location.Off
            End If
        End Set
    End Property

    Protected m_opacity As Integer
    Public Property opacity() As Integer
        Get
            Return m_opacity
        End Get
        Set(ByVal value As Integer)
            If value <> m_opacity Then
                last_change = DateTime.Now.Ticks
            End If
            ' The stamp compares the raw value, while the stored value is clamped: -5 becomes 0
            ' and 150 becomes 100. Setting 150 when the stored value is already 100 still stamps
            ' last_change.
            If value < 0 Then
                value = 0
            ElseIf value > 100 Then
                value = 100
            End If
            m_opacity = value
        End Set
    End Property
    Protected m_aspect As Single
    ''' <summary>
    ''' Update_Image divides Screen_Height by this value to get Screen_Width. Because the setter
    ''' does not stamp, a new aspect takes effect only when some other change causes a reload.
    ''' </summary>
    Public Property Aspect As Single
        Get
            Return m_aspect
        End Get
        Set(ByVal value As Single)
            m_aspect = value
        End Set
    End Property


    ''' <summary>
    ''' This disposes any bitmap and resets the caption, flags, filename, opacity and rectangle. It
    ''' does not touch m_key, m_aspect, m_uses_custom_aspect or the timestamps.
    ''' </summary>
    Public Shared Function Clear(ByRef source As tagged_image) As Boolean


        source.m_caption = ""
        source.m_captionlocation = Caption_Location.Off
        source.m_draw_grayscale = False
        source.m_enabled = False
        source.m_image = ""
        If source.m_loaded_image IsNot Nothing Then
            source.m_loaded_image.Dispose()
            source.m_loaded_image = Nothing
        End If
        source.m_opacity = 100
        ' The rectangle becomes zero position and zero size, so Is_Visible returns no intersection
        ' until a size is set.
        source.m_size = New Rectangle

    End Function

    ''' <summary>
    ''' Map coordinates become screen coordinates by subtracting the screen's upper-left corner and
    ''' multiplying by scale; Single values are rounded to whole pixels by the Rectangle
    ''' constructor. For example, Screen_X 150, upLeft.X 100 and scale 2 give x 100, and a width of
    ''' 50 becomes 100. A disabled overlay returns False.
    ''' </summary>
    Public Shared Function Is_Visible(ByRef source As tagged_image, ByRef target_rect As Rectangle, ByVal scale As Single, ByVal screen_upLeft As PointF) As Boolean
        If source.m_enabled Then
            Dim visible_rect As Rectangle
            Dim new_X, new_Y As Single
            Dim new_width, new_height As Single
            new_X = scale * (source.Screen_X - screen_upLeft.X)
            new_Y = scale * (source.Screen_Y - screen_upLeft.Y)
            new_width = scale * source.Screen_Width
            new_height = scale * source.Screen_Height
            visible_rect = New Rectangle(new_X, new_Y, new_width, new_height)
            If target_rect.IntersectsWith(visible_rect) Then
                Return True
            End If
        End If
        Return False
    End Function
    ''This function will purge the old bitmap and reload it from file
    Public Shared Function Update_Image(ByRef source As tagged_image) As Boolean
        Dim s As Boolean
        s = False
        ' A disabled instance loads nothing, but the stamp at the end still marks its settings as
        ' applied.
        If source.m_enabled Then
            Try
                If source.m_image IsNot Nothing Then
                    ' The old bitmap is freed before the existence check, so a missing file leaves
                    ' Image as Nothing and the function returns False.
                    If source.m_loaded_image IsNot Nothing Then
                        source.m_loaded_image.Dispose()
                        source.m_loaded_image = Nothing
                    End If
                    If System.IO.File.Exists(source.m_image) Then
                        ' The width follows from the height and Aspect: for example, height 200
                        ' and Aspect 0.5 give width 400. The Screen_Width setter stamps
                        ' last_change when the width changes.
                        source.Screen_Width = source.Screen_Height / source.Aspect
                        'resize it
                        Dim file_img As New Bitmap(source.filename)
                        ' The bitmap is redrawn at the screen size into a new one, and the
                        ' file-backed bitmap is disposed right away, so the file is not held open.
                        source.m_loaded_image = New Bitmap(file_img, source.Screen_Width, source.Screen_Height)
                        file_img.Dispose()
                        file_img = Nothing
                        'draw the caption
                        If source.Cap_Loc <> Caption_Location.Off Then
                            draw_caption(source)
                        End If
                        If source.draw_grayscale Then
                            ImagingNET.Imaging_Tools.Grayscale(source.m_loaded_image)
                        End If
                        'apply contrast settings
                        If source.use_lighten Then
                            ImagingNET.Imaging_Tools.Contrast(source.m_loaded_image, source.opacity, -1, ImagingNET.Imaging_Tools.Contrast_Style.LIGHTEN)
                        End If
                        s = True
                    Else
                        s = False
                    End If
                End If

            Catch ex As Exception
                ' The failure path sets m_enabled directly, bypassing the Enabled setter, so
                ' last_change is not stamped; the overlay stays off until it is enabled again.
                MsgBox("Error Loading " & source.m_image)
                source.m_enabled = False
                If source.m_loaded_image IsNot Nothing Then
                    source.m_loaded_image.Dispose()
                    source.m_loaded_image = Nothing
                End If
                source.last_update = DateTime.Now.Ticks
                s = False
            End Try

        End If
        ' This runs on every path, including disabled and failed loads, and the timestamp it
        ' writes is what makes Draw_Image treat the settings as current.
        source.last_update = DateTime.Now.Ticks
        Return s
    End Function
    ''The private for the draw image function
    Private Shared Sub draw_caption(ByRef source As tagged_image)
        Dim txt_font As Font = Nothing
        Dim font_size As Int32
        Dim g As Graphics = Nothing
        If source.Cap_Loc <> Caption_Location.Off Then
            Dim p As GraphicsPath

            ' The font size is one twelfth of the bitmap's shorter side, capped at 20 px. A
            ' 300x120 bitmap gives 10 px, 600x480 gives 40 capped to 20, and 50x40 gives 3, which
            ' is below 5, so no caption is drawn.
            If source.m_loaded_image.Width > source.m_loaded_image.Height Then
                font_size = source.m_loaded_image.Height / 12
            Else
                font_size = source.m_loaded_image.Width / 12
            End If
            If font_size > 20 Then
                font_size = 20
            End If

            ' The path is created whether or not text is added, and it is disposed along with the
            ' font and graphics below.
            p = New GraphicsPath()
            If font_size >= 5 Then
                g = Graphics.FromImage(source.m_loaded_image)
                txt_font = New Font(FontFamily.GenericSerif, font_size, FontStyle.Regular, GraphicsUnit.Pixel)
                Dim s As SizeF = g.MeasureString(source.Caption, txt_font)
                Dim loc_x, loc_y As Single
                ' Each branch computes the text's top-left point from the measured size. For
                ' example, Bottom with an image 300 px wide and text 100 px wide gives x = 150 -
                ' 50 = 100, with y placing the text against the bottom edge.
                If source.Cap_Loc = Caption_Location.Bottom Then
                    loc_x = source.m_loaded_image.Width / 2 - s.Width / 2
                    loc_y = source.m_loaded_image.Height - s.Height
                ElseIf source.Cap_Loc = Caption_Location.Center Then
                    loc_x = source.m_loaded_image.Width / 2 - s.Width / 2
                    loc_y = source.m_loaded_image.Height / 2 - s.Height
                ElseIf source.Cap_Loc = Caption_Location.Left Then
                    loc_x = 0
                    loc_y = source.m_loaded_image.Height / 2 - s.Height
                ElseIf source.Cap_Loc = Caption_Location.Right Then
                    loc_x = source.m_loaded_image.Width - s.Width
                    loc_y = source.m_loaded_image.Height / 2 - s.Height
                ElseIf source.Cap_Loc = Caption_Location.Top Then
                    loc_x = source.m_loaded_image.Width / 2 - s.Width / 2
                    loc_y = 0
                Else
                    loc_x = Single.NaN
                End If
                If loc_x <> Single.NaN Then
                    ' Style 0 is FontStyle.Regular. The glyph outlines are filled in light gray
                    ' with no stroke.
                    p.AddString(source.Caption, FontFamily.GenericSerif, 0, font_size, New PointF(loc_x, loc_y), StringFormat.GenericDefault)
                    g.FillPath(Brushes.LightGray, p)
                End If

            End If
            If txt_font IsNot Nothing Then
                txt_font.Dispose()
                txt_font = Nothing
            End If
            If g IsNot Nothing Then
                g.Flush()
                g.Dispose()
                g = Nothing
            End If
            If p IsNot Nothing Then
                p.Dispose()
                p = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' The image is drawn only when the overlay is enabled, after a reload if the settings are
    ''' stale. If the reload left no bitmap, DrawImage throws and the Catch returns False.
    ''' </summary>
    Public Shared Function Draw_Image(ByRef source As tagged_image, ByRef target_graphics As Graphics, ByRef visible_rect_area As Rectangle, ByVal scale As Single) As Boolean
        Dim temp_image As Bitmap = Nothing
        Dim visible_rect As Rectangle
        Try
            If source.Enabled = True Then
                If source.last_update <= source.last_change Then
                    Update_Image(source)
                End If
                ' The image is drawn at its unscaled Screen_X and Screen_Y, at the pixel size
                ' Update_Image gave it.
                target_graphics.DrawImage(source.m_loaded_image, source.Screen_X, source.Screen_Y)
            End If
        Catch ex As Exception
            If temp_image IsNot Nothing Then
                temp_image.Dispose()
                temp_image = Nothing
            End If
            visible_rect = New Rectangle
            Return False
        End Try

    End Function
End Class
