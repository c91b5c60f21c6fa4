' Keeps a list of the system's profiles that the user can add to, edit and remove through a
' dialog, and draws the selected profile. The shared system object is set by import and read by
' every profile routine, so import has to run before the form loads; populateProfiles reads
' thisSystem without a null check. Selection changes, list rebuilds and the redraw menus all
' invalidate the viewport, and its Paint handler calls Draw. The same Draw also fills the exported
' bitmap and each printed page. Draw returns True only when a profile was actually drawn, and it
' writes its failure messages onto the surface instead of raising them.
Imports QUALEZA.QUALEZASystem

Public Class frmElevations2
    '===
    'Declarations
    '===
    Private thisSystem As QUALEZA.QUALEZASystem 'access to system object
    Private Prof_Graphics As System.Drawing.Graphics
    ''' <summary>
    ''' Fractions of the target size kept free around the plot. For a 600 by 600 export, pad_h is 90
    ''' and pad_v is 60.
    ''' </summary>
    Private axes_padding As PointF = New PointF(0.15, 0.1) 'room for the axes, their labels and the title
    '===
    'Startup stuff
    '===
    Public Sub import(ByRef currSystem As QUALEZA.QUALEZASystem)
        thisSystem = currSystem
        populateProfiles()
    End Sub

    Private Sub frmElevations2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These styles are set on the form itself. The profile is drawn in pbViewport's own Paint
        ' handler.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        ' Builds the list again when the form loads, once import has already supplied thisSystem.
        populateProfiles()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
        ' The menu Close and Cancel handlers below close the form without disposing it.
        Me.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        Me.Dispose()
    End Sub

    '===
    'Profile Stuff
    '===
    Private Sub populateProfiles()
        ' The selection is saved before the list is cleared and restored only if the same object
        ' is still listed. After a removal the selection is lost, so the view shows "Nothing
        ' Selected.".
        Dim sel_item As Object = Me.lstProfiles.SelectedItem
        Me.lstProfiles.Items.Clear()
        Dim next_profile As Profile
        For Each next_profile In thisSystem.Profile_Data.Values
            Me.lstProfiles.Items.Add(next_profile)
        Next

        If sel_item IsNot Nothing AndAlso lstProfiles.Items.Contains(sel_item) Then
            Me.lstProfiles.SelectedItem = sel_item
        End If
        pbViewport.Invalidate()
    End Sub

    Private Sub createProfile()
        Dim frm_new As New dlgNewProfile
        ' Nothing as the profile argument opens the dialog for a new profile. editProfile passes
        ' the selected profile instead.
        frm_new.loadData(thisSystem, Nothing)
        Dim new_profile As Profile
        Me.SuspendLayout()
        If frm_new.ShowDialog() = Windows.Forms.DialogResult.OK Then
            new_profile = frm_new.updateProfile()
            populateProfiles()
            ' The new profile gets highlighted only if updateProfile returns the same instance
            ' that populateProfiles just added from Profile_Data.
            Me.lstProfiles.SelectedItem = new_profile
        End If
        frm_new.Dispose()
        Me.ResumeLayout()
    End Sub

    Private Sub editProfile()
        If Me.lstProfiles.SelectedItem Is Nothing Then
            MsgBox("No profile to edit. Select a profile first!", , "No Profile Selected")
            Return
        End If
        Dim ret_profile As Profile = DirectCast(Me.lstProfiles.SelectedItem, Profile)
        Dim frm_new As New dlgNewProfile
        frm_new.loadData(thisSystem, ret_profile)
        Me.SuspendLayout()
        If frm_new.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ret_profile = frm_new.updateProfile()
            populateProfiles()
            Me.lstProfiles.SelectedItem = ret_profile
        End If
        frm_new.Dispose()
        Me.ResumeLayout()
        pbViewport.Invalidate()
    End Sub

    Private Sub removeProfile()
        If Me.lstProfiles.SelectedItem Is Nothing Then
            MsgBox("No profile selected. Select a profile to remove!", , "No Profile Selected")
            Return
        End If
        Dim del_profile As Profile = DirectCast(Me.lstProfiles.SelectedItem, Profile)
        ' The profile is removed from the shared collection straight away, and choosing Cancel
        ' afterwards does not bring it back.
        thisSystem.Profile_Data.remove(del_profile)
        populateProfiles()
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        createProfile()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        editProfile()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Me.removeProfile()
    End Sub

    Private Sub lstProfiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstProfiles.SelectedIndexChanged
        pbViewport.Invalidate()
    End Sub

    '='''
    'Drawing Corner
    '='''
    Private Sub pbViewport_Paint(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.Forms.PaintEventArgs) _
                                        Handles pbViewport.Paint
        ' The rectangle starts at the box's origin and covers its whole client size.
        Dim targetRect As New Rectangle(0, 0, pbViewport.Width, pbViewport.Height)
        Prof_Graphics = e.Graphics
        Draw(Prof_Graphics, targetRect)
    End Sub

    ''' <summary>
    ''' Draws onto any Graphics surface inside TargetRect. Each non-drawing outcome returns False:
    ''' nothing selected, an invalid profile, or any exception, which is caught and its message
    ''' drawn at the top-left corner.
    ''' </summary>
    Public Function Draw(ByRef system_graphics As System.Drawing.Graphics, _
                        ByVal TargetRect As Rectangle) As Boolean
        Try
            'Stage the Profile Drawer
            Dim penpath_data_array() As Profile.penPathPair

            'Matrix that maps the profile onto the view
            Dim drawMat As New Drawing2D.Matrix

            'Calculate the viewing padding scale transform
            Dim pad_h As Integer = CType(TargetRect.Width * axes_padding.X, Integer)
            ' CType rounds the padding to a whole number of pixels, so every later offset is an
            ' integer.
            Dim pad_v As Integer = CType(TargetRect.Height * axes_padding.Y, Integer)

            'Check if the combo index change was not cleared
            If Me.lstProfiles.SelectedItem Is Nothing Then
                Using fnt As New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold)
                    Dim replaceSize As SizeF = system_graphics.MeasureString("Nothing Selected.", fnt)
                    system_graphics.DrawString("Nothing Selected.", fnt, _
                                                Brushes.Black, (TargetRect.Width / 2) - (replaceSize.Width / 2), _
                                                (TargetRect.Height / 2) - (replaceSize.Height / 2))
                End Using
                Draw = False
                Exit Function
            End If


            'Draw Profile
            Dim selectedProfile As Profile
            selectedProfile = DirectCast(Me.lstProfiles.SelectedItem, Profile)
            ' An invalid profile is not drawn. A centred hint about branch membership is shown
            ' instead.
            If selectedProfile.Is_Valid Then
                'Flush
                system_graphics.Clear(Color.White)

                'Draw Profile
                penpath_data_array = selectedProfile.Draw(selectedProfile.get_start, selectedProfile.get_end)

                'Check is values could be drawn
                If penpath_data_array Is Nothing Then
                    ' Both throws end in the Catch below, which writes the message on the view and
                    ' returns False.
                    Throw New Exception("Could Not Generate Graphics.")
                End If

                'Iterate penpath data
                Dim i As Integer
                ' Every pair is checked before any path is drawn, so one missing entry leaves only
                ' the error text on the cleared surface.
                For i = 0 To penpath_data_array.Length - 1
                    If penpath_data_array(i) Is Nothing Then
                        Throw New Exception("Could Not Generate Graphics")
                    End If
                Next i

                ' The plot leaves pad_h on the left but only half of pad_h on the right, and pad_v
                ' at both top and bottom. At 600 by 600 this gives X=90, Y=60, width 600-135=465
                ' and height 600-120=480.
                Dim viewRect As New Rectangle(TargetRect.X + pad_h, _
                                                TargetRect.Y + pad_v, _
                                                TargetRect.Width - CInt(1.5 * pad_h), _
                                                TargetRect.Height - 2 * pad_v)

                'Determine the draw matrix
                Dim phys_ex As RectangleF = selectedProfile.get_physical_extents
                ' Scale is applied first, and then Append adds the translation. A point (x, y)
                ' therefore lands at (x*sx + viewRect.Right, y*sy + viewRect.Bottom). For a 465
                ' pixel wide plot over a physical width of 1000, sx is 0.465.
                drawMat.Scale(viewRect.Width / phys_ex.Width, viewRect.Height / phys_ex.Height)
                drawMat.Translate(viewRect.Width + viewRect.X, viewRect.Height + viewRect.Y, _
                                    System.Drawing.Drawing2D.MatrixOrder.Append)
                For i = 0 To penpath_data_array.Length - 1
                    ' Transform changes the path object itself, and the pair's own pen then draws
                    ' it.
                    penpath_data_array(i).Path.Transform(drawMat)
                    system_graphics.DrawPath(penpath_data_array(i).Pen, penpath_data_array(i).Path)
                Next i

                'Draw window here
                selectedProfile.Draw_Window(system_graphics, TargetRect, viewRect)

                Draw = True
            Else
                Using fnt As New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold)
                    Dim replaceSize As SizeF = system_graphics.MeasureString("Could not Draw Profile." & ControlChars.NewLine & _
                                                                                "Are the selected elements in the same branch?", fnt)
                    system_graphics.DrawString("Could not Draw Profile." & ControlChars.NewLine & _
                                                "Are the selected elements in the same branch?", fnt, _
                                                Brushes.Black, (TargetRect.Width / 2) - (replaceSize.Width / 2), _
                                                (TargetRect.Height / 2) - (replaceSize.Height / 2))
                End Using
                Draw = False
            End If
        Catch ex As Exception
            'Clear missing elements and alert 
            Using fnt As New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold)
                ' The surface is not cleared first, so the message may appear over anything that
                ' was already drawn.
                system_graphics.DrawString(ex.Message, fnt, Brushes.Black, TargetRect.X, TargetRect.Y)
            End Using
            Draw = False
        End Try
    End Function

    'System Menu
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub mnuRedraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRedraw.Click
        pbViewport.Invalidate()
    End Sub

    Private Sub mnuRecalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRecalc.Click
        ' Recalc just repaints. Every paint asks the profile for new pen paths through
        ' selectedProfile.Draw.
        pbViewport.Invalidate()
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        call_help()
    End Sub

    Public Sub call_help()
        Try
            ' The manual is looked up in the folder that holds the running executable.
            Dim path As String = Application.StartupPath
            path = path & "\Manual.pdf"
            ' The manual is expected next to the executable. The desktop's opener opens it with
            ' the viewer associated with PDF files.
            If IO.File.Exists(path) Then
                TELRORIA.OpenDocument(path)
            Else
                MsgBox("Could Not Find " & path)
            End If
        Catch ex As Exception
            MsgBox("Error Loading Help Documentation")
        End Try
    End Sub

    Private Sub mnuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrint.Click
        printProfile()
    End Sub

    Private Sub mnuExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExport.Click
        'Get file path from user
        Dim filePath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)

        ' The dialog starts in the user's documents folder. Only the chosen file name is passed on
        ' to exportFile.
        Dim SFD As New System.Windows.Forms.SaveFileDialog

        SFD.Title = "Export Picture to..."
        SFD.InitialDirectory = filePath
        SFD.Filter = "Bitmap (*.bmp)|*.bmp|" & _
                     "Joint Photographic Experts Group (*.jpg)|*.jpg|" & _
                     "Graphics Interchange Format (*.gif)|*.gif|" & _
                     "Tagged Image File Format (*.tif)|*.tif|" & _
                     "Portable Network Graphics (*.png)|*.png|" & _
                     "Windows Metafile (*.wmf)|*.wmf|" & _
                     "Enhanced Windows Metafile (*.emf)|*.emf|" & _
                     "Icon (*.ico)|*.ico|" & _
                     "Exchangable Image File (*.exif)|*.exif|" & _
                     "All Image Files|*.bmp;*.emf;*.exif;*.jpg;*.gif;*.tif;*.png;*.wmf;*.ico|" & _
                     "All Files|*.*"

        'Did the user sucessfully select the location?
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            filePath = SFD.FileName
            'Try and export the file
            exportFile(filePath)
        End If
    End Sub

    Private Sub exportFile(ByVal filename As String)
        Dim exportG As Graphics = Nothing
        Dim exportB As Bitmap = Nothing
        Try
            ' 600 pixels at 200 dpi makes an image three inches square.
            exportB = New Bitmap(600, 600)
            exportB.SetResolution(200, 200)

            exportG = System.Drawing.Graphics.FromImage(exportB)

            'Final Image Rectangle
            Dim screenRect As New Rectangle(0, 0, exportB.Width, exportB.Height)

            'Draw the image to the file
            Draw(exportG, screenRect)

            ' Draw catches its own errors, so the file is still saved when the profile could not
            ' be drawn. The format follows the chosen extension, and PNG is used for the others.
            exportB.Save(filename, TELRORIA.GraphicsTools.ExportFormat(filename))
            MsgBox("Sucessfully Saved " & filename)
        Catch ex As Exception
            'Display Error Message
            MsgBox("Error: Cound not generate " & filename)
        End Try
        ' The graphics and bitmap are released after the Try block, so this happens whether the
        ' save succeeded or failed.
        If Not exportG Is Nothing Then
            exportG.Dispose()
        End If
        If Not exportB Is Nothing Then
            exportB.Dispose()
        End If
        exportG = Nothing
        exportB = Nothing
    End Sub

    Private Sub printProfile()
        Try
            ' The same PrintDocument is handed to the dialog, so its PrintPage handler below does
            ' the drawing.
            dlgPrint.Document = pdProfile


            If dlgPrint.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' The document is read back from the dialog before printing, so the printer
                ' settings chosen there are used.
                pdProfile = dlgPrint.Document
                pdProfile.Print()
            End If
        Catch ex As Exception
            MsgBox("Error: Cound not print current profile.")
        End Try
    End Sub

    Private Sub pdProfile_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdProfile.PrintPage
        ' The height is derived from the margin width at a 1.39 ratio, so a 650 unit margin gives
        ' 650/1.39, about 467.6, rounded to 468. The drawing starts at the page origin, not at the
        ' margin's corner.
        Dim drawRect As New Rectangle(0, 0, e.MarginBounds.Width, CType(e.MarginBounds.Width / 1.39, Integer))
        Draw(e.Graphics, drawRect)
        ' Each print job puts the profile on a single page.
        e.HasMorePages = False
    End Sub
End Class
