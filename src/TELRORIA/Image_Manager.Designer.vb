<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Image_Manager
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Image_Manager))
        Me.btn_close = New System.Windows.Forms.Button
        Me.Pnl_preview = New System.Windows.Forms.Panel
        Me.btn_Preview = New System.Windows.Forms.Button
        Me.btn_New = New System.Windows.Forms.Button
        Me.Num_MaxImages = New System.Windows.Forms.NumericUpDown
        Me.lst_images = New System.Windows.Forms.ListBox
        Me.btn_Delete = New System.Windows.Forms.Button
        Me.lbl_MaxImages = New System.Windows.Forms.Label
        Me.dlg_SelectImage = New System.Windows.Forms.OpenFileDialog
        Me.Pnl_ImageProp = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chk_grayscale = New System.Windows.Forms.CheckBox
        Me.lbl_opacity = New System.Windows.Forms.Label
        Me.chk_PreserveRatio = New System.Windows.Forms.CheckBox
        Me.rdo_usecustom = New System.Windows.Forms.RadioButton
        Me.rdo_useimage = New System.Windows.Forms.RadioButton
        Me.lbl_width = New System.Windows.Forms.Label
        Me.num_width = New System.Windows.Forms.NumericUpDown
        Me.lbl_height = New System.Windows.Forms.Label
        Me.num_height = New System.Windows.Forms.NumericUpDown
        Me.lbl_pany = New System.Windows.Forms.Label
        Me.Num_opacity = New System.Windows.Forms.NumericUpDown
        Me.lbl_panx = New System.Windows.Forms.Label
        Me.num_pany = New System.Windows.Forms.NumericUpDown
        Me.chk_enabled = New System.Windows.Forms.CheckBox
        Me.num_panx = New System.Windows.Forms.NumericUpDown
        Me.btn_Update = New System.Windows.Forms.Button
        Me.lbl_alignment = New System.Windows.Forms.Label
        Me.cbo_Alignment = New System.Windows.Forms.ComboBox
        Me.lbl_Caption = New System.Windows.Forms.Label
        Me.lbl_filename = New System.Windows.Forms.Label
        Me.btn_getfile = New System.Windows.Forms.Button
        Me.txt_caption = New System.Windows.Forms.TextBox
        Me.txt_filename = New System.Windows.Forms.TextBox
        Me.tt_help = New System.Windows.Forms.ToolTip(Me.components)
        Me.Pnl_preview.SuspendLayout()
        CType(Me.Num_MaxImages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Pnl_ImageProp.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.num_width, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_height, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Num_opacity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_pany, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_panx, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btn_close
        '
        Me.btn_close.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_close.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_close.Location = New System.Drawing.Point(112, 368)
        Me.btn_close.Name = "btn_close"
        Me.btn_close.Size = New System.Drawing.Size(72, 24)
        Me.btn_close.TabIndex = 14
        Me.btn_close.Text = "Close"
        Me.tt_help.SetToolTip(Me.btn_close, "Closes the imaging window")
        '
        'Pnl_preview
        '
        Me.Pnl_preview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Pnl_preview.Controls.Add(Me.btn_Preview)
        Me.Pnl_preview.Controls.Add(Me.btn_New)
        Me.Pnl_preview.Controls.Add(Me.Num_MaxImages)
        Me.Pnl_preview.Controls.Add(Me.lst_images)
        Me.Pnl_preview.Controls.Add(Me.btn_Delete)
        Me.Pnl_preview.Controls.Add(Me.lbl_MaxImages)
        Me.Pnl_preview.Controls.Add(Me.btn_close)
        Me.Pnl_preview.Location = New System.Drawing.Point(8, 8)
        Me.Pnl_preview.Name = "Pnl_preview"
        Me.Pnl_preview.Size = New System.Drawing.Size(288, 408)
        Me.Pnl_preview.TabIndex = 7
        '
        'btn_Preview
        '
        Me.btn_Preview.Location = New System.Drawing.Point(88, 336)
        Me.btn_Preview.Name = "btn_Preview"
        Me.btn_Preview.Size = New System.Drawing.Size(120, 24)
        Me.btn_Preview.TabIndex = 3
        Me.btn_Preview.Text = "Preview Images..."
        Me.tt_help.SetToolTip(Me.btn_Preview, "Allows the user to prieview any non-blank images.")
        '
        'btn_New
        '
        Me.btn_New.Location = New System.Drawing.Point(88, 272)
        Me.btn_New.Name = "btn_New"
        Me.btn_New.Size = New System.Drawing.Size(120, 24)
        Me.btn_New.TabIndex = 1
        Me.btn_New.Text = "New Image"
        Me.tt_help.SetToolTip(Me.btn_New, "Creates a new, blank image.")
        '
        'Num_MaxImages
        '
        Me.Num_MaxImages.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Num_MaxImages.Location = New System.Drawing.Point(208, 248)
        Me.Num_MaxImages.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.Num_MaxImages.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Num_MaxImages.Name = "Num_MaxImages"
        Me.Num_MaxImages.Size = New System.Drawing.Size(64, 20)
        Me.Num_MaxImages.TabIndex = 24
        Me.Num_MaxImages.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Num_MaxImages.Value = New Decimal(New Integer() {9, 0, 0, 0})
        '
        'lst_images
        '
        Me.lst_images.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lst_images.Location = New System.Drawing.Point(8, 8)
        Me.lst_images.Name = "lst_images"
        Me.lst_images.Size = New System.Drawing.Size(272, 225)
        Me.lst_images.Sorted = True
        Me.lst_images.TabIndex = 18
        Me.tt_help.SetToolTip(Me.lst_images, "The list of currenly existing images")
        '
        'btn_Delete
        '
        Me.btn_Delete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_Delete.Location = New System.Drawing.Point(88, 304)
        Me.btn_Delete.Name = "btn_Delete"
        Me.btn_Delete.Size = New System.Drawing.Size(120, 24)
        Me.btn_Delete.TabIndex = 2
        Me.btn_Delete.Text = "Remove Selected"
        Me.tt_help.SetToolTip(Me.btn_Delete, "Removes the currently selected image.")
        '
        'lbl_MaxImages
        '
        Me.lbl_MaxImages.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_MaxImages.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_MaxImages.Location = New System.Drawing.Point(8, 248)
        Me.lbl_MaxImages.Name = "lbl_MaxImages"
        Me.lbl_MaxImages.Size = New System.Drawing.Size(192, 16)
        Me.lbl_MaxImages.TabIndex = 23
        Me.lbl_MaxImages.Text = "Maximum number of images:"
        Me.lbl_MaxImages.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dlg_SelectImage
        '
        Me.dlg_SelectImage.CheckFileExists = False
        Me.dlg_SelectImage.DefaultExt = "bmp"
        Me.dlg_SelectImage.Filter = resources.GetString("dlg_SelectImage.Filter")
        Me.dlg_SelectImage.FilterIndex = 7
        Me.dlg_SelectImage.Title = "Select Image"
        '
        'Pnl_ImageProp
        '
        Me.Pnl_ImageProp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Pnl_ImageProp.Controls.Add(Me.Panel1)
        Me.Pnl_ImageProp.Controls.Add(Me.lbl_alignment)
        Me.Pnl_ImageProp.Controls.Add(Me.cbo_Alignment)
        Me.Pnl_ImageProp.Controls.Add(Me.lbl_Caption)
        Me.Pnl_ImageProp.Controls.Add(Me.lbl_filename)
        Me.Pnl_ImageProp.Controls.Add(Me.btn_getfile)
        Me.Pnl_ImageProp.Controls.Add(Me.txt_caption)
        Me.Pnl_ImageProp.Controls.Add(Me.txt_filename)
        Me.Pnl_ImageProp.Location = New System.Drawing.Point(304, 8)
        Me.Pnl_ImageProp.Name = "Pnl_ImageProp"
        Me.Pnl_ImageProp.Size = New System.Drawing.Size(280, 408)
        Me.Pnl_ImageProp.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chk_grayscale)
        Me.Panel1.Controls.Add(Me.lbl_opacity)
        Me.Panel1.Controls.Add(Me.chk_PreserveRatio)
        Me.Panel1.Controls.Add(Me.rdo_usecustom)
        Me.Panel1.Controls.Add(Me.rdo_useimage)
        Me.Panel1.Controls.Add(Me.lbl_width)
        Me.Panel1.Controls.Add(Me.num_width)
        Me.Panel1.Controls.Add(Me.lbl_height)
        Me.Panel1.Controls.Add(Me.num_height)
        Me.Panel1.Controls.Add(Me.lbl_pany)
        Me.Panel1.Controls.Add(Me.Num_opacity)
        Me.Panel1.Controls.Add(Me.lbl_panx)
        Me.Panel1.Controls.Add(Me.num_pany)
        Me.Panel1.Controls.Add(Me.chk_enabled)
        Me.Panel1.Controls.Add(Me.num_panx)
        Me.Panel1.Controls.Add(Me.btn_Update)
        Me.Panel1.Location = New System.Drawing.Point(16, 152)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(256, 248)
        Me.Panel1.TabIndex = 15
        '
        'chk_grayscale
        '
        Me.chk_grayscale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_grayscale.Location = New System.Drawing.Point(72, 168)
        Me.chk_grayscale.Name = "chk_grayscale"
        Me.chk_grayscale.Size = New System.Drawing.Size(136, 24)
        Me.chk_grayscale.TabIndex = 15
        Me.chk_grayscale.Text = "Convert to Grayscale"
        Me.tt_help.SetToolTip(Me.chk_grayscale, "Indicates that the image will be converted to grayscale when drawn.")
        '
        'lbl_opacity
        '
        Me.lbl_opacity.Location = New System.Drawing.Point(8, 144)
        Me.lbl_opacity.Name = "lbl_opacity"
        Me.lbl_opacity.Size = New System.Drawing.Size(96, 16)
        Me.lbl_opacity.TabIndex = 11
        Me.lbl_opacity.Text = "Opacity"
        '
        'chk_PreserveRatio
        '
        Me.chk_PreserveRatio.Location = New System.Drawing.Point(64, 32)
        Me.chk_PreserveRatio.Name = "chk_PreserveRatio"
        Me.chk_PreserveRatio.Size = New System.Drawing.Size(168, 16)
        Me.chk_PreserveRatio.TabIndex = 9
        Me.chk_PreserveRatio.Tag = ""
        Me.chk_PreserveRatio.Text = "Keep Aspect Ratio"
        Me.tt_help.SetToolTip(Me.chk_PreserveRatio, "Indicates that the aspect ratio will be preserved when changing the image size (p" & _
                "revents stretching).")
        '
        'rdo_usecustom
        '
        Me.rdo_usecustom.Checked = True
        Me.rdo_usecustom.Location = New System.Drawing.Point(120, 8)
        Me.rdo_usecustom.Name = "rdo_usecustom"
        Me.rdo_usecustom.Size = New System.Drawing.Size(112, 24)
        Me.rdo_usecustom.TabIndex = 8
        Me.rdo_usecustom.TabStop = True
        Me.rdo_usecustom.Text = "Use Custom Size"
        Me.tt_help.SetToolTip(Me.rdo_usecustom, "Uses a user defined width and height.")
        '
        'rdo_useimage
        '
        Me.rdo_useimage.Location = New System.Drawing.Point(8, 8)
        Me.rdo_useimage.Name = "rdo_useimage"
        Me.rdo_useimage.Size = New System.Drawing.Size(104, 24)
        Me.rdo_useimage.TabIndex = 7
        Me.rdo_useimage.Text = "Use Image Size"
        Me.tt_help.SetToolTip(Me.rdo_useimage, "Uses the image's width and height.")
        '
        'lbl_width
        '
        Me.lbl_width.Location = New System.Drawing.Point(8, 72)
        Me.lbl_width.Name = "lbl_width"
        Me.lbl_width.Size = New System.Drawing.Size(80, 16)
        Me.lbl_width.TabIndex = 0
        Me.lbl_width.Text = "Width (Pixels)"
        Me.lbl_width.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'num_width
        '
        Me.num_width.Location = New System.Drawing.Point(128, 72)
        Me.num_width.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.num_width.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.num_width.Name = "num_width"
        Me.num_width.Size = New System.Drawing.Size(88, 20)
        Me.num_width.TabIndex = 11
        Me.num_width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tt_help.SetToolTip(Me.num_width, "The width of the image in pixels.")
        Me.num_width.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lbl_height
        '
        Me.lbl_height.Location = New System.Drawing.Point(8, 48)
        Me.lbl_height.Name = "lbl_height"
        Me.lbl_height.Size = New System.Drawing.Size(80, 16)
        Me.lbl_height.TabIndex = 0
        Me.lbl_height.Text = "Height  (pixels)"
        Me.lbl_height.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'num_height
        '
        Me.num_height.Location = New System.Drawing.Point(128, 48)
        Me.num_height.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.num_height.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.num_height.Name = "num_height"
        Me.num_height.Size = New System.Drawing.Size(88, 20)
        Me.num_height.TabIndex = 10
        Me.num_height.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tt_help.SetToolTip(Me.num_height, "The height of the image in pixels.")
        Me.num_height.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lbl_pany
        '
        Me.lbl_pany.Location = New System.Drawing.Point(8, 120)
        Me.lbl_pany.Name = "lbl_pany"
        Me.lbl_pany.Size = New System.Drawing.Size(104, 16)
        Me.lbl_pany.TabIndex = 0
        Me.lbl_pany.Text = "Left Edge Location"
        Me.lbl_pany.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Num_opacity
        '
        Me.Num_opacity.Location = New System.Drawing.Point(128, 144)
        Me.Num_opacity.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Num_opacity.Name = "Num_opacity"
        Me.Num_opacity.Size = New System.Drawing.Size(88, 20)
        Me.Num_opacity.TabIndex = 14
        Me.Num_opacity.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tt_help.SetToolTip(Me.Num_opacity, "The opacity of the image. 100=Solid, 1=almost invisible.")
        Me.Num_opacity.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'lbl_panx
        '
        Me.lbl_panx.Location = New System.Drawing.Point(8, 96)
        Me.lbl_panx.Name = "lbl_panx"
        Me.lbl_panx.Size = New System.Drawing.Size(104, 16)
        Me.lbl_panx.TabIndex = 0
        Me.lbl_panx.Text = "Top Edge Location"
        Me.lbl_panx.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'num_pany
        '
        Me.num_pany.Location = New System.Drawing.Point(128, 96)
        Me.num_pany.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.num_pany.Name = "num_pany"
        Me.num_pany.Size = New System.Drawing.Size(88, 20)
        Me.num_pany.TabIndex = 12
        Me.num_pany.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tt_help.SetToolTip(Me.num_pany, "The location of the top of the image (pixels from the origin)")
        '
        'chk_enabled
        '
        Me.chk_enabled.Checked = True
        Me.chk_enabled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_enabled.Location = New System.Drawing.Point(72, 192)
        Me.chk_enabled.Name = "chk_enabled"
        Me.chk_enabled.Size = New System.Drawing.Size(112, 24)
        Me.chk_enabled.TabIndex = 16
        Me.chk_enabled.Text = "Show this Picture"
        Me.tt_help.SetToolTip(Me.chk_enabled, "Allows the user to turn an image on or off.")
        '
        'num_panx
        '
        Me.num_panx.Location = New System.Drawing.Point(128, 120)
        Me.num_panx.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.num_panx.Name = "num_panx"
        Me.num_panx.Size = New System.Drawing.Size(88, 20)
        Me.num_panx.TabIndex = 13
        Me.num_panx.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tt_help.SetToolTip(Me.num_panx, "The location of the left edge of the image (pixels from the origin)")
        '
        'btn_Update
        '
        Me.btn_Update.Location = New System.Drawing.Point(96, 216)
        Me.btn_Update.Name = "btn_Update"
        Me.btn_Update.Size = New System.Drawing.Size(64, 24)
        Me.btn_Update.TabIndex = 17
        Me.btn_Update.Text = "Update"
        Me.tt_help.SetToolTip(Me.btn_Update, "Updates the currenly selected image to reflect the values shown above.")
        '
        'lbl_alignment
        '
        Me.lbl_alignment.Location = New System.Drawing.Point(16, 112)
        Me.lbl_alignment.Name = "lbl_alignment"
        Me.lbl_alignment.Size = New System.Drawing.Size(176, 16)
        Me.lbl_alignment.TabIndex = 0
        Me.lbl_alignment.Text = "Caption Alignment"
        Me.lbl_alignment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbo_Alignment
        '
        Me.cbo_Alignment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbo_Alignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbo_Alignment.Items.AddRange(New Object() {"Top", "Bottom", "Left", "Right", "Center", "No Caption"})
        Me.cbo_Alignment.Location = New System.Drawing.Point(16, 128)
        Me.cbo_Alignment.Name = "cbo_Alignment"
        Me.cbo_Alignment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbo_Alignment.Size = New System.Drawing.Size(176, 21)
        Me.cbo_Alignment.TabIndex = 6
        Me.tt_help.SetToolTip(Me.cbo_Alignment, "The caption Alignment for the current image.")
        '
        'lbl_Caption
        '
        Me.lbl_Caption.Location = New System.Drawing.Point(16, 72)
        Me.lbl_Caption.Name = "lbl_Caption"
        Me.lbl_Caption.Size = New System.Drawing.Size(192, 16)
        Me.lbl_Caption.TabIndex = 0
        Me.lbl_Caption.Text = "Description (Also used as caption)"
        '
        'lbl_filename
        '
        Me.lbl_filename.Location = New System.Drawing.Point(24, 0)
        Me.lbl_filename.Name = "lbl_filename"
        Me.lbl_filename.Size = New System.Drawing.Size(56, 16)
        Me.lbl_filename.TabIndex = 0
        Me.lbl_filename.Text = "Filename"
        '
        'btn_getfile
        '
        Me.btn_getfile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_getfile.Location = New System.Drawing.Point(64, 40)
        Me.btn_getfile.Name = "btn_getfile"
        Me.btn_getfile.Size = New System.Drawing.Size(144, 24)
        Me.btn_getfile.TabIndex = 4
        Me.btn_getfile.Text = "Change File Name"
        Me.tt_help.SetToolTip(Me.btn_getfile, "Allows the user to change the filename displayed above.")
        '
        'txt_caption
        '
        Me.txt_caption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_caption.Location = New System.Drawing.Point(16, 88)
        Me.txt_caption.Name = "txt_caption"
        Me.txt_caption.Size = New System.Drawing.Size(232, 20)
        Me.txt_caption.TabIndex = 5
        Me.tt_help.SetToolTip(Me.txt_caption, "A Description/Caption for the selected image.")
        '
        'txt_filename
        '
        Me.txt_filename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_filename.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txt_filename.Location = New System.Drawing.Point(16, 16)
        Me.txt_filename.Name = "txt_filename"
        Me.txt_filename.ReadOnly = True
        Me.txt_filename.Size = New System.Drawing.Size(256, 20)
        Me.txt_filename.TabIndex = 0
        Me.txt_filename.TabStop = False
        Me.tt_help.SetToolTip(Me.txt_filename, "Displays the filename. Press change Filename to change this value.")
        '
        'Image_Manager
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 426)
        Me.Controls.Add(Me.Pnl_preview)
        Me.Controls.Add(Me.Pnl_ImageProp)
        Me.MinimumSize = New System.Drawing.Size(600, 460)
        Me.Name = "Image_Manager"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Image_Manager"
        Me.Pnl_preview.ResumeLayout(False)
        CType(Me.Num_MaxImages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Pnl_ImageProp.ResumeLayout(False)
        Me.Pnl_ImageProp.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.num_width, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_height, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Num_opacity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_pany, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_panx, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btn_close As System.Windows.Forms.Button
    Friend WithEvents Pnl_preview As System.Windows.Forms.Panel
    Friend WithEvents dlg_SelectImage As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Pnl_ImageProp As System.Windows.Forms.Panel
    Friend WithEvents txt_filename As System.Windows.Forms.TextBox
    Friend WithEvents txt_caption As System.Windows.Forms.TextBox
    Friend WithEvents num_width As System.Windows.Forms.NumericUpDown
    Friend WithEvents num_pany As System.Windows.Forms.NumericUpDown
    Friend WithEvents num_panx As System.Windows.Forms.NumericUpDown
    Friend WithEvents btn_getfile As System.Windows.Forms.Button
    Friend WithEvents btn_Update As System.Windows.Forms.Button
    Friend WithEvents lbl_filename As System.Windows.Forms.Label
    Friend WithEvents lbl_Caption As System.Windows.Forms.Label
    Friend WithEvents lbl_width As System.Windows.Forms.Label
    Friend WithEvents lbl_height As System.Windows.Forms.Label
    Friend WithEvents lbl_panx As System.Windows.Forms.Label
    Friend WithEvents lbl_pany As System.Windows.Forms.Label
    Friend WithEvents num_height As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbo_Alignment As System.Windows.Forms.ComboBox
    Friend WithEvents chk_enabled As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rdo_usecustom As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_useimage As System.Windows.Forms.RadioButton
    Friend WithEvents chk_PreserveRatio As System.Windows.Forms.CheckBox
    Friend WithEvents Num_opacity As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_opacity As System.Windows.Forms.Label
    Friend WithEvents lbl_alignment As System.Windows.Forms.Label
    Friend WithEvents chk_grayscale As System.Windows.Forms.CheckBox
    Friend WithEvents Num_MaxImages As System.Windows.Forms.NumericUpDown
    Friend WithEvents lst_images As System.Windows.Forms.ListBox
    Friend WithEvents btn_Delete As System.Windows.Forms.Button
    Friend WithEvents lbl_MaxImages As System.Windows.Forms.Label
    Friend WithEvents btn_New As System.Windows.Forms.Button
    Friend WithEvents btn_Preview As System.Windows.Forms.Button
    Friend WithEvents tt_help As System.Windows.Forms.ToolTip
End Class
