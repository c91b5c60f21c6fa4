' Previews images from an Image_Subsystem. import stores the subsystem and lists only the entries
' whose file exists on disk. Each selection change repaints the preview box, and the paint handler
' looks up the selected image by key and draws it scaled to fit, keeping its proportions and
' centered on a dark gray background.
Option Explicit On 
Option Strict On

Imports Serial_Collections
Imports System.Drawing
Imports System.Windows.Forms


Public Class frmImage_Preview

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private m_images As Image_Subsystem
    ''' <summary>
    ''' A Nothing argument empties the list and closes the form instead of loading anything.
    ''' </summary>
    Public Sub import(ByRef images As Image_Subsystem)
        If Images Is Nothing = False Then
            Me.m_images = images
            Make_list()
        Else
            Me.lst_images.Items.Clear()
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Entries whose filename no longer exists are skipped, so the list can be shorter than the
    ''' subsystem.
    ''' </summary>
    Private Sub Make_list()
        Me.lst_images.Items.Clear()

        Dim temp_image As tagged_image
        For Each temp_image In Me.m_images.Values
            If System.IO.File.Exists(temp_image.filename) = True Then
                Me.lst_images.Items.Add(New Image_Identifier(temp_image))
            End If
        Next

    End Sub

    ''' <summary>
    ''' With no selection the handler returns before anything is drawn, not even the gray
    ''' background.
    ''' </summary>
    Private Sub pbPreview_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbPreview.Paint
        If Me.lst_images.SelectedItem Is Nothing = True Then Exit Sub
        Dim temp_image As tagged_image = Get_Image()
        'draw the background
        e.Graphics.FillRectangle(Brushes.DarkGray, 0, 0, Me.pbPreview.Width, Me.pbPreview.Height)
        If temp_image Is Nothing = False Then
            ' Update_Image is called before the Image property is read, and the image is drawn
            ' only when Image is set afterwards.
            tagged_image.Update_Image(temp_image)
            If temp_image.Image Is Nothing = False Then
                Dim scale, pic_width_px, pic_height_px, pic_margin As Integer

                ' Wide images are fitted by width first and then shrunk again if too tall: an
                ' 800x600 image in a 400x200 box gets width 400 and height 300, which exceeds 200,
                ' so height becomes 200 and width 267, with a left margin of 66.
                If temp_image.Screen_Width >= temp_image.Screen_Height Then
                    If Me.pbPreview.Width < temp_image.Screen_Width Then
                        scale = Me.pbPreview.Width
                    Else
                        scale = temp_image.Screen_Width
                    End If
                    pic_width_px = scale
                    pic_height_px = CInt(temp_image.Screen_Height * (scale / temp_image.Screen_Width))
                    If pic_height_px > Me.pbPreview.Height Then
                        pic_height_px = Me.pbPreview.Height
                        pic_width_px = CInt(temp_image.Screen_Width * (pic_height_px / temp_image.Screen_Height))
                    End If
                    pic_margin = CInt((Me.pbPreview.Width - pic_width_px) / 2)
                    e.Graphics.DrawImage(temp_image.Image, pic_margin, CInt((Me.pbPreview.Height - pic_height_px) / 2), pic_width_px, pic_height_px)
                Else
                    ' Tall images are fitted by height: a 300x600 image in a 400x200 box gets
                    ' height 200 and width 100, with a left margin of 150.
                    If Me.pbPreview.Height < temp_image.Screen_Height Then
                        scale = Me.pbPreview.Height
                    Else
                        scale = temp_image.Screen_Height
                    End If
                    pic_height_px = scale
                    pic_width_px = CInt(temp_image.Screen_Width * (scale / temp_image.Screen_Height))
                    pic_margin = CInt((Me.pbPreview.Width - pic_width_px) / 2)
                    e.Graphics.DrawImage(temp_image.Image, pic_margin, CInt((Me.pbPreview.Height - pic_height_px) / 2), pic_width_px, pic_height_px)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Linear search by key over the subsystem; returns Nothing if the selected key is gone, and
    ''' needs a selected item, which the paint handler checks first.
    ''' </summary>
    Private Function Get_Image() As tagged_image
        Dim temp_ident As Image_Identifier = CType(Me.lst_images.SelectedItem, Image_Identifier)
        Dim temp_image As tagged_image
        For Each temp_image In Me.m_images.Values
            If temp_image.Key = temp_ident.key Then Return temp_image
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Flips to False on the first selection change, so Invalidate runs only once, while Refresh
    ''' repaints synchronously on every change.
    ''' </summary>
    Dim do_update As Boolean = True
    Private Sub lst_images_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lst_images.SelectedIndexChanged
        If do_update = True Then
            do_update = False
            Me.pbPreview.Invalidate()
        End If
        Me.pbPreview.Refresh()
    End Sub

    ''' <summary>
    ''' These styles are set on the form itself to cut flicker when it paints.
    ''' </summary>
    Private Sub frmImage_Preview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set optimized double buffer to reduce flickering
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
    End Sub

    Private Sub btn_close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_close.Click
        Me.lst_images.Items.Clear()
        Me.Close()
    End Sub
End Class
