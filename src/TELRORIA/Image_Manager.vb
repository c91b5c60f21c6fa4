''' <summary>
''' A Windows Forms editor for a collection of tagged images held in an Image_Subsystem. The caller
''' passes the collection in with Import_List, and the user picks entries in a list box and edits
''' filename, caption position, size, position, opacity and flags in the controls. Update writes
''' those values back to the image, and Export_List drops images that have no filename before
''' handing the collection back. The list box holds Image_Identifier wrappers matched by key, and
''' Reset_List rebuilds it while keeping the selected key. The do_update flag and last_key together
''' let CompareToImage detect unsaved edits before the selection changes, before a preview or a new
''' image, and before closing; Set_Visibility unlocks the controls in tiers.
''' </summary>
Public Class Image_Manager
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nothing until Import_List is called; Reset_List and cleanImages check for that, but the
    ''' button handlers call its methods directly.
    ''' </summary>
    Dim m_image_list As Image_Subsystem 'the images in the system (passed when window opens)
    ''' <summary>
    ''' Set to False around code-driven selection changes so that lst_images_SelectedIndexChanged
    ''' neither re-runs the unsaved-data check nor reloads the controls.
    ''' </summary>
    Dim do_update As Boolean = True 'whether or not the displayed values should be used to update values on screen 
    ''' <summary>
    ''' Key of the image whose values the controls were last loaded for; while it is empty,
    ''' CompareToImage reports that nothing is unsaved.
    ''' </summary>
    Dim last_key As String = "" 'last key selected (used to hold information when changing selected images)

    ''' <summary>
    ''' Must run before the form is used. The maximum comes from the collection and must lie inside
    ''' the spinner's Minimum..Maximum range, or NumericUpDown throws.
    ''' </summary>
    Public Sub Import_List(ByRef images As Image_Subsystem)
        m_image_list = images
        Num_MaxImages.Value = m_image_list.Max_Images
        Reset_List()
    End Sub
    '
    '       Export_List (public)
    '
    Public Sub Export_List(ByRef images As Image_Subsystem)
        ' True skips rebuilding the list box, since the form is being closed; images without a
        ' filename are removed from the collection before it is returned.
        Me.cleanImages(True)
        m_image_list.Max_Images = Num_MaxImages.Value
        images = m_image_list
    End Sub

    Private Sub Image_Manager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Set_Visibility()
    End Sub
    ''' <summary>
    ''' Passing True compares the controls against the currently selected item rather than last_key.
    ''' Answering No cancels the close.
    ''' </summary>
    Private Sub frm_Image_Manager_Close(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If CompareToImage(True) = False Then
            'if the current image is not equal to the last saved image, prompt to save/discard
            If MsgBox("Image data has not been updated! Closing the form before pressing 'Update' will cause this data to be lost. Do you wish to continue?", MsgBoxStyle.YesNo, "Unsaved Data") = MsgBoxResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub
    '
    '       New Image (creates new image with blank values
    '
    Private Sub btn_New_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_New.Click
        ' Starts True so a new image is created unless the user chooses to keep unsaved edits.
        Dim ok_to_change As Boolean = True
        Dim tmp_img As tagged_image
        Dim tmp_ID As Image_Identifier
        Dim i As Integer
        If Not CompareToImage() Then
            ' Only prompts when a filename is entered; edits to an image with no file are
            ' discarded without asking.
            If Not txt_filename.Text = "" Then
                If MsgBox("Image data has not been updated! This data will not be shown in the image preview. Do you wish to continue?", MsgBoxStyle.YesNo, "Unsaved Data") = MsgBoxResult.No Then
                    ok_to_change = False
                End If
            End If
        End If
        ' Re-selects the image being edited, with do_update off so the selection handler does not
        ' reload or re-prompt.
        If Not ok_to_change Then
            'the user chose to keep the unsaved image selected
            do_update = False
            'search for the unsaved image..
            For Each tmp_ID In lst_images.Items
                If tmp_ID.key = last_key Then
                    lst_images.SelectedItem = tmp_ID
                    Exit For
                End If
            Next
            do_update = True
        Else
            tmp_img = New tagged_image
            tmp_img.Caption = "New Image"
            ' Add reports failure with False; on success the index returned by Items.Add selects
            ' the new entry, which raises the selection handler with do_update on.
            If m_image_list.Add(tmp_img) Then
                i = lst_images.Items.Add(New Image_Identifier(tmp_img))
                lst_images.SelectedIndex = i
            Else 'error only if max_image value is less then the size of the image list (all values should fall in line then)
                ' A full collection is the only failure with a specific message.
                If m_image_list.Count = m_image_list.Max_Images Then
                    MsgBox("Could not add image. Maximum number of images reached.")
                Else    'not really sure when this could happen... 
                    MsgBox("Could not add image")
                End If
            End If


        End If
        Set_Visibility()
    End Sub
    '
    '       Delete Image (removes currently selected image)
    '              
    Private Sub btn_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Delete.Click
        Dim tmp_img As tagged_image
        Dim i As Integer
        If lst_images.SelectedItem IsNot Nothing Then
            ' The image is looked up by the selected wrapper's key, and its index is saved before
            ' Reset_List clears the list.
            tmp_img = m_image_list.getImageFromKey(CType(lst_images.SelectedItem, Image_Identifier).key)
            i = lst_images.SelectedIndex
            If tmp_img IsNot Nothing Then
                m_image_list.Remove(tmp_img)
            End If
            ' The removed key no longer exists, so the rebuilt list comes back with nothing
            ' selected.
            Reset_List()
            ' Selects the entry above the deleted one when that index still fits. For example,
            ' deleting index 3 of 5 leaves 4 items, so index 2 is selected; deleting index 0, or
            ' index 4 of 5 (4 is not below the new count of 4), clears the selection instead.
            If i > 0 And i < lst_images.Items.Count Then
                lst_images.SelectedIndex = i - 1
            Else
                lst_images.SelectedItem = Nothing
            End If
            Set_Visibility()
        End If
    End Sub
    '---------------------------------------------------------------
    '         Preview Pictures (Shows the list of images with current caption and locations)          
    '
    Private Sub btn_Preview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Preview.Click
        'preview returns no caption for empty images
        Dim frmimage As frmImage_Preview
        Dim tmp_id As Image_Identifier

        ' The preview reads only the stored collection, so control values not yet written with
        ' Update do not appear in it.
        If Not CompareToImage() Then
            'if the current image is not equal to the last saved image, prompt to save/discard
            If MsgBox("Image data has not been updated! This data will not be shown in the image preview. Do you wish to continue?", MsgBoxStyle.YesNo, "Unsaved Data") = MsgBoxResult.No Then
                ' The user declined, so the edited image is re-selected without triggering the
                ' selection handler and no preview is shown.
                do_update = False
                'search for the unsaved image..
                For Each tmp_id In lst_images.Items
                    If tmp_id.key = last_key Then
                        lst_images.SelectedItem = tmp_id
                        Exit For
                    End If
                Next
                do_update = True
            Else
                ' Rebuilds the list so captions changed by earlier updates are shown before the
                ' modal preview opens.
                Reset_List()
                frmimage = New frmImage_Preview
                frmimage.import(m_image_list)
                frmimage.ShowDialog()
            End If
        Else
            Reset_List()
            frmimage = New frmImage_Preview
            frmimage.import(m_image_list)
            frmimage.ShowDialog()
        End If

    End Sub
    '
    '       Close button handler
    '
    Private Sub btn_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_close.Click
        Me.Close()
    End Sub

    Private Sub btn_getfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_getfile.Click
        Dim tstbitmap As System.Drawing.Bitmap = Nothing
        ' The dialog always opens in the user's documents folder, and RestoreDirectory puts the
        ' process's current directory back afterwards.
        dlg_SelectImage.RestoreDirectory = True

        dlg_SelectImage.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)

        ' Cancel leaves the current file and settings untouched.
        If dlg_SelectImage.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        ' A path that no longer exists is treated like a failed load: filename cleared, image size
        ' mode and enabled flag unset.
        If System.IO.File.Exists(dlg_SelectImage.FileName) Then
            Try
                ' Constructing the bitmap checks that the file decodes as an image; it is disposed
                ' at once because a Bitmap keeps its source file open while alive.
                tstbitmap = New System.Drawing.Bitmap(dlg_SelectImage.FileName)
                tstbitmap.Dispose()
                tstbitmap = Nothing
                ' The path, image-size mode and enabled flag are set only in the controls; nothing
                ' reaches the stored image until Update.
                txt_filename.Text = dlg_SelectImage.FileName
                rdo_useimage.Checked = True
                chk_enabled.Checked = True
            Catch ex As Exception
                If Not tstbitmap Is Nothing Then
                    tstbitmap.Dispose()
                    tstbitmap = Nothing
                End If
                ' The exception text is appended so the user sees why decoding failed.
                MsgBox("Invalid or Corrupt Image File: " & ex.Message)
                txt_filename.Text = ""
                rdo_useimage.Checked = False
                chk_enabled.Checked = False
            End Try
        Else
            txt_filename.Text = ""
            rdo_useimage.Checked = False
            chk_enabled.Checked = False

        End If
        ' Whether the file exists decides which editing controls Set_Visibility unlocks, so it is
        ' re-run after any outcome.
        Set_Visibility()
    End Sub

    Private Sub btn_Update_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Update.Click
        ' Writes the controls into the selected image, then reloads the controls from it so they
        ' show the stored values (such as a computed width), which CompareToImage will then match.
        set_image_values()
        get_image_values()
    End Sub

    '           Reset_List (resets the image identifier list)
    Private Sub Reset_List()
        ' The selected key is captured first because Clear discards the selection.
        Dim key As String = ""
        Dim tmp_img As tagged_image
        Dim tmp_id As Image_Identifier
        If Not lst_images.SelectedItem Is Nothing Then
            key = CType(lst_images.SelectedItem, Image_Identifier).key
        End If
        ' Clearing and re-selecting raise SelectedIndexChanged; with do_update off, the handler
        ' only records last_key and refreshes visibility.
        do_update = False
        lst_images.Items.Clear()
        If m_image_list IsNot Nothing Then
            ' One wrapper per image, in the order the collection's Values yields them.
            For Each tmp_img In m_image_list.Values
                lst_images.Items.Add(New Image_Identifier(tmp_img))
            Next
            ' Restores the previous selection by key; if the key is empty or gone, nothing is
            ' selected.
            For Each tmp_id In lst_images.Items
                If tmp_id.key = key Then
                    lst_images.SelectedItem = tmp_id
                    Exit For
                End If
            Next
        End If
        do_update = True
    End Sub
    '
    '       cleanImages (removes all images with nothing in them from the list
    '                   this WILL write an update back to the list
    Private Sub cleanImages(Optional ByVal closing As Boolean = True)
        ' Images with an empty filename count as empty.
        Dim tmpimg As tagged_image
        Dim tmp_array As String() = Nothing
        Dim key As String
        If m_image_list IsNot Nothing Then
            For Each tmpimg In m_image_list.Values
                ' Keys are collected first and removed afterwards, because removing items from a
                ' collection while enumerating it can invalidate the enumerator.
                If tmpimg.filename = "" Then
                    If tmp_array Is Nothing Then
                        ReDim tmp_array(0)
                    Else
                        ' ReDim Preserve to the old Length raises the upper bound by one, so an
                        ' array of length 1 becomes length 2 and the new key goes in the last
                        ' slot.
                        ReDim Preserve tmp_array(tmp_array.Length)
                    End If
                    tmp_array(tmp_array.Length - 1) = tmpimg.Key
                End If
            Next

            If Not tmp_array Is Nothing Then
                For Each key In tmp_array
                    ' Removal here is by key string, whereas btn_Delete_Click passes the
                    ' tagged_image itself.
                    m_image_list.Remove(key)
                Next
            End If

            ' When closing, the list box is left as is because the form is going away.
            If Not closing Then
                Reset_List()
            End If
        End If


    End Sub

    '---------------------------------------------------------------------------------

    Private Sub Set_Visibility()
        ' The current size-mode and preserve-ratio choices are captured before everything is
        ' disabled and are re-applied when their controls are unlocked again.
        Dim useImageSize As Boolean = rdo_useimage.Checked
        Dim userPreserveRatio As Boolean = chk_PreserveRatio.Checked
        ' Layout is suspended so the many Enabled/Show changes below produce a single relayout at
        ' ResumeLayout.
        Me.SuspendLayout()
        ' Every control starts disabled or hidden; the nested checks below unlock them tier by
        ' tier.
        btn_Delete.Enabled = False
        btn_Delete.TabStop = False
        btn_Preview.Enabled = False
        btn_Preview.TabStop = False
        btn_getfile.Enabled = False
        btn_getfile.TabStop = False
        cbo_Alignment.Enabled = False
        cbo_Alignment.TabStop = False
        txt_caption.Enabled = False
        txt_caption.TabStop = False
        rdo_useimage.Enabled = False
        rdo_useimage.TabStop = False
        rdo_usecustom.Enabled = False
        rdo_usecustom.TabStop = False
        chk_PreserveRatio.Enabled = False
        chk_PreserveRatio.TabStop = False

        Num_opacity.Hide()
        Num_opacity.TabStop = False
        chk_grayscale.Enabled = False
        chk_enabled.Enabled = False
        btn_Update.Enabled = False
        btn_Update.TabStop = False

        num_height.Hide()
        num_height.TabStop = False
        num_width.Hide()
        num_width.TabStop = False

        num_panx.Hide()
        lbl_panx.TabStop = False
        num_pany.Hide()
        lbl_pany.TabStop = False

        ' With an empty list only New is usable, so it is shown in red and focused as the next
        ' step.
        btn_New.ForeColor = Color.Red
        btn_New.Focus()
        ' Any item in the list enables Delete and Preview.
        If (lst_images.Items.Count > 0) Then
            btn_New.ForeColor = Color.Black
            btn_Delete.Enabled = True
            btn_Delete.TabStop = True
            btn_Preview.Enabled = True
            btn_Preview.TabStop = True
            ' A selection enables choosing a file; the file button stays red and focused until the
            ' filename points to an existing file.
            If lst_images.SelectedItem IsNot Nothing Then
                btn_getfile.Enabled = True
                btn_getfile.TabStop = True
                btn_getfile.ForeColor = Color.Red
                btn_getfile.Focus()
                ' Only an existing file unlocks caption, alignment, Update, size mode, position,
                ' opacity and flags, and focus moves on to the caption box.
                If System.IO.File.Exists(txt_filename.Text) Then
                    btn_getfile.ForeColor = Color.Black
                    txt_caption.Enabled = True
                    txt_caption.TabStop = True
                    txt_caption.Focus()
                    cbo_Alignment.Enabled = True
                    cbo_Alignment.TabStop = True
                    btn_Update.Enabled = True
                    btn_Update.TabStop = True
                    rdo_useimage.Enabled = True
                    rdo_useimage.TabStop = True
                    rdo_usecustom.Enabled = True
                    rdo_usecustom.TabStop = True
                    If useImageSize Then
                        rdo_useimage.Checked = True
                    Else
                        rdo_usecustom.Checked = True
                    End If

                    num_panx.Show()
                    num_panx.TabStop = True
                    num_pany.Show()
                    num_pany.TabStop = True
                    Num_opacity.Show()
                    Num_opacity.TabStop = True
                    chk_grayscale.Enabled = True
                    chk_enabled.Enabled = True


                    ' The height spinner and preserve-ratio box apply only to custom sizing.
                    If rdo_usecustom.Checked Then
                        chk_PreserveRatio.Enabled = True
                        chk_PreserveRatio.TabStop = True
                        num_height.Show()
                        num_height.TabStop = True

                        If userPreserveRatio Then
                            chk_PreserveRatio.Checked = True
                        Else
                            chk_PreserveRatio.Checked = False
                        End If
                        ' Width is shown only when the ratio is not preserved, because
                        ' set_image_values otherwise derives width from height.
                        If Not chk_PreserveRatio.Checked Then
                            num_width.Show()
                            num_width.TabStop = True
                        End If
                    End If

                End If
            End If
        End If

        Me.ResumeLayout()
    End Sub

    Private Sub set_image_values()
        Dim key As String
        Dim aspect As Double
        Dim timg As tagged_image
        Dim orig_width As Integer
        Dim orig_height As Integer
        Dim bmap As System.Drawing.Bitmap = Nothing
        ' Does nothing without a selection.
        If lst_images.SelectedItem IsNot Nothing Then
            key = CType(lst_images.SelectedItem, Image_Identifier).key
            timg = m_image_list.getImageFromKey(key)
            ' Defaults used if the bitmap cannot be read: aspect 1 and natural size 0 by 0.
            aspect = 1.0
            orig_width = 0
            orig_height = 0
            Try
                If timg IsNot Nothing Then
                    ' The key variable is reused for the alignment text, upper-cased so it matches
                    ' regardless of case; anything unmatched, including "No Caption", maps to Off.
                    key = CStr(cbo_Alignment.SelectedItem).ToUpper
                    ' Filename and caption are written before the bitmap is checked.
                    timg.filename = txt_filename.Text
                    timg.Caption = txt_caption.Text
                    Select Case key
                        Case "TOP"
                            timg.Cap_Loc = tagged_image.Caption_Location.Top
                        Case "BOTTOM"
                            timg.Cap_Loc = tagged_image.Caption_Location.Bottom
                        Case "LEFT"
                            timg.Cap_Loc = tagged_image.Caption_Location.Left
                        Case "RIGHT"
                            timg.Cap_Loc = tagged_image.Caption_Location.Right
                        Case "CENTER"
                            timg.Cap_Loc = tagged_image.Caption_Location.Center
                        Case Else
                            timg.Cap_Loc = tagged_image.Caption_Location.Off
                    End Select
                    Try

                        ' The file is reopened to read its natural size, and aspect is height over
                        ' width. An 800 by 600 image gives 600 / 800 = 0.75.
                        bmap = New System.Drawing.Bitmap(txt_filename.Text)
                        orig_width = bmap.Width
                        orig_height = bmap.Height
                        aspect = CType(orig_height, Double) / CType(orig_width, Double)
                        bmap.Dispose()
                        bmap = Nothing
                    Catch ex As Exception
                        'handles a currupt image, and/or an invalid filename
                        If Not bmap Is Nothing Then
                            bmap.Dispose()
                            bmap = Nothing
                        End If
                        If Not timg Is Nothing Then
                            timg = New tagged_image
                        End If
                        txt_filename.Text = ""
                        dlg_SelectImage.FileName = ""
                        MsgBox("Invalid or Corrupt File Load Error.")
                    End Try

                    ' Custom sizing always takes the height from the spinner.
                    If rdo_usecustom.Checked Then
                        'thu image's size will be changed to what is shown (take a look at aspect, if ratio is not preserved, make sure to update it)
                        timg.Screen_Height = CType(num_height.Value, Integer)
                        If chk_PreserveRatio.Checked Then
                            ' Width is derived to keep the file's proportions. A height of 300
                            ' with aspect 0.75 gives 300 / 0.75 = 400.
                            timg.Screen_Width = timg.Screen_Height / aspect
                            timg.Use_Custom_Ratio = False
                        Else
                            timg.Use_Custom_Ratio = True
                            timg.Screen_Width = CType(num_width.Value, Integer)
                            ' With a free ratio, aspect is recomputed from the chosen size. For
                            ' example, 300 high by 200 wide stores 1.5.
                            aspect = CType(timg.Screen_Height / timg.Screen_Width, Single)
                        End If
                    Else
                        'the image's size will be its own
                        timg.Use_Custom_Ratio = False
                        ' Natural size is used here; it stays 0 by 0 if the bitmap could not be
                        ' read above.
                        timg.Screen_Width = orig_width
                        timg.Screen_Height = orig_height
                    End If
                    timg.Aspect = aspect

                    timg.Screen_X = CType(num_panx.Value, Integer)
                    timg.Screen_Y = CType(num_pany.Value, Integer)
                    timg.opacity = CType(Num_opacity.Value, Integer)
                    timg.draw_grayscale = chk_grayscale.Checked
                    timg.Enabled = chk_enabled.Checked

                End If
            Catch ex As Exception
                ' The outer handler covers failures in the field assignments and shows the
                ' exception text.
                If Not bmap Is Nothing Then
                    bmap.Dispose()
                    bmap = Nothing
                End If
                If Not timg Is Nothing Then
                    timg = New tagged_image
                End If
                MsgBox(ex.Message)
            End Try
            ' Rebuilt so an edited caption appears in the list box.
            Reset_List()
        End If


    End Sub

    Private Sub get_image_values()
        ' With no selection, the controls fall back to fixed defaults: no caption, image size,
        ' preserved ratio, 50 by 50, position 0,0, opacity 100, enabled.
        If lst_images.SelectedItem Is Nothing Then
            txt_filename.Text = ""
            txt_caption.Text = ""
            cbo_Alignment.SelectedItem = "No Caption"
            rdo_useimage.Checked = True
            rdo_usecustom.Checked = False
            chk_PreserveRatio.Checked = True
            Dim intvalue As Integer = 0
            If intvalue > 0 Then
                num_height.Value = intvalue
            Else
                num_height.Value = 50
            End If

            intvalue = 0
            If intvalue > 0 Then
                num_width.Value = intvalue
            Else
                num_width.Value = 50

            End If
            intvalue = 0
            If intvalue >= 0 Then
                num_panx.Value = intvalue
            Else
                num_panx.Value = 0
            End If
            intvalue = 0
            If intvalue >= 0 Then
                num_pany.Value = intvalue
            Else
                num_pany.Value = 0
            End If
            intvalue = 100
            If intvalue > 100 Then
                Num_opacity.Value = 100
            ElseIf intvalue < 0 Then
                Num_opacity.Value = 0
            Else
                Num_opacity.Value = intvalue
            End If

            chk_grayscale.Checked = False
            chk_enabled.Checked = True
        Else
            Dim key As String = CType(lst_images.SelectedItem, Image_Identifier).key
            Dim timg As tagged_image = m_image_list.getImageFromKey(key)
            txt_filename.Text = timg.filename
            txt_caption.Text = timg.Caption

            Select Case timg.Cap_Loc
                Case tagged_image.Caption_Location.Top
                    cbo_Alignment.SelectedItem = "Top"
                Case tagged_image.Caption_Location.Bottom
                    cbo_Alignment.SelectedItem = "Bottom"
                Case tagged_image.Caption_Location.Left
                    cbo_Alignment.SelectedItem = "Left"
                Case tagged_image.Caption_Location.Right
                    cbo_Alignment.SelectedItem = "Right"
                Case tagged_image.Caption_Location.Center
                    cbo_Alignment.SelectedItem = "Center"
                Case Else
                    cbo_Alignment.SelectedItem = "No Caption"
            End Select
            ' A stored image always shows in custom-size mode, since its width and height are
            ' explicit numbers.
            rdo_usecustom.Checked = True
            ' The checkbox is the inverse of Use_Custom_Ratio, matching how set_image_values and
            ' CompareToImage treat it.
            chk_PreserveRatio.Checked = Not timg.Use_Custom_Ratio
            Dim intvalue As Integer = timg.Screen_Height
            ' A stored size of 0 or less is shown as 50. An image stored at 0 by 0 then differs
            ' from the controls, so CompareToImage reports unsaved data for it until Update stores
            ' 50.
            If intvalue > 0 Then
                num_height.Value = intvalue
            Else
                num_height.Value = 50
            End If
            intvalue = timg.Screen_Width
            If intvalue > 0 Then
                num_width.Value = intvalue
            Else
                num_width.Value = 50
            End If
            intvalue = timg.Screen_X
            ' Negative positions are shown as 0.
            If intvalue >= 0 Then
                num_panx.Value = intvalue
            Else
                num_panx.Value = 0
            End If
            intvalue = timg.Screen_Y
            If intvalue >= 0 Then
                num_pany.Value = intvalue
            Else
                num_pany.Value = 0
            End If
            intvalue = timg.opacity
            ' Opacity is clamped to 0..100 before display; a stored 150 shows as 100.
            If intvalue > 100 Then
                Num_opacity.Value = 100
            ElseIf intvalue < 0 Then
                Num_opacity.Value = 0

            Else
                Num_opacity.Value = intvalue

            End If

            chk_grayscale.Checked = timg.draw_grayscale
            chk_enabled.Checked = timg.Enabled
        End If
    End Sub

    Private Sub rdo_useimage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_useimage.CheckedChanged
        ' Switching between image and custom size changes which size controls are unlocked.
        Set_Visibility()
    End Sub

    Private Sub rdo_usecustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_usecustom.CheckedChanged

    End Sub

    Private Sub lst_images_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles lst_images.SelectedIndexChanged
        ' A cleared selection, such as during Reset_List's Clear, is ignored.
        If Not lst_images.SelectedItem Is Nothing Then
            If do_update Then
                ' last_key still holds the previously shown image here, so the check is against
                ' the old image, not the one just clicked.
                If CompareToImage() = False Then
                    'if the last selected image does not match it's related image from the image list...
                    Me.prompt_To_Save()
                Else
                    'the image is saved.. good to update
                    get_image_values()
                End If
            End If
            ' SelectedItem is read again here, so if prompt_To_Save restored the old item,
            ' last_key stays on the old image.
            last_key = CType(lst_images.SelectedItem, Image_Identifier).key
            Set_Visibility()
        End If
    End Sub

    Private Sub prompt_To_Save()
        ' With no previously shown image there is nothing to lose.
        If Not last_key = "" Then
            If MsgBox("Image data has not been updated! Changing the selected image without pressing 'Update' will cause this data to be lost. Do you wish to continue?", MsgBoxStyle.YesNo, "Unsaved Data") = MsgBoxResult.No Then
                Dim tmp_ID As Image_Identifier
                ' Choosing No restores the previous item with do_update off, so the nested
                ' selection event only records last_key.
                do_update = False
                'search for the unsaved image..
                For Each tmp_ID In lst_images.Items
                    If tmp_ID.key = last_key Then
                        lst_images.SelectedItem = tmp_ID
                        Exit For
                    End If
                Next
                do_update = True
            Else
                ' Choosing Yes discards the edits by loading the newly selected image into the
                ' controls.
                get_image_values()
            End If
        End If
    End Sub

    Private Function CompareToImage(Optional ByVal closing As Boolean = False) As Boolean
        Dim isequal As Boolean
        Dim timg As tagged_image
        Dim key As String = ""
        ' The close handler passes True to compare against the current selection; every other
        ' caller uses last_key.
        If closing Then
            If lst_images.SelectedItem IsNot Nothing Then
                key = CType(lst_images.SelectedItem, Image_Identifier).key
            End If
        Else
            key = last_key
        End If

        If key <> "" Then
            timg = m_image_list.getImageFromKey(key)
            If timg Is Nothing Then
                ' A key whose image cannot be found counts as matching, so the user is not
                ' prompted.
                Return True
            End If
            isequal = (timg.filename = txt_filename.Text)
            isequal = isequal And (timg.Caption = txt_caption.Text)
            ' Alignment is compared only when the combo box has an item; the enum is mapped to the
            ' same upper-case texts that set_image_values parses.
            If cbo_Alignment.SelectedItem IsNot Nothing Then
                key = CStr(cbo_Alignment.SelectedItem).ToUpper
                Select Case timg.Cap_Loc
                    Case tagged_image.Caption_Location.Top
                        isequal = isequal And (key = "TOP")
                    Case tagged_image.Caption_Location.Bottom
                        isequal = isequal And (key = "BOTTOM")
                    Case tagged_image.Caption_Location.Left
                        isequal = isequal And (key = "LEFT")
                    Case tagged_image.Caption_Location.Right
                        isequal = isequal And (key = "RIGHT")
                    Case tagged_image.Caption_Location.Center
                        isequal = isequal And (key = "CENTER")
                    Case Else
                        isequal = isequal And (key = "NO CAPTION")
                End Select
            End If
            ' They match when the preserve-ratio box is the inverse of Use_Custom_Ratio.
            isequal = isequal And (Not (timg.Use_Custom_Ratio = chk_PreserveRatio.Checked))
            ' Stored numbers are compared with the spinners' Decimal values, so display clamping
            ' in get_image_values also counts as a difference.
            isequal = isequal And timg.Screen_Height = num_height.Value
            isequal = isequal And timg.Screen_Width = num_width.Value
            isequal = isequal And timg.Screen_X = num_panx.Value
            isequal = isequal And timg.Screen_Y = num_pany.Value
            isequal = isequal And timg.opacity = Num_opacity.Value
            isequal = isequal And (timg.draw_grayscale = chk_grayscale.Checked)
            isequal = isequal And (timg.Enabled = chk_enabled.Checked)
        Else
            Return True
        End If
        Return isequal
    End Function

    Private Sub chk_PreserveRatio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_PreserveRatio.CheckedChanged
        ' Toggling ratio preservation shows or hides the width spinner.
        Set_Visibility()
    End Sub
End Class
