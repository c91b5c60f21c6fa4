Partial Class frmImage_Preview
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lst_images As System.Windows.Forms.ListBox
    Friend WithEvents pbPreview As System.Windows.Forms.PictureBox
    Friend WithEvents btn_close As System.Windows.Forms.Button
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents tt_help As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lst_images = New System.Windows.Forms.ListBox()
        Me.pbPreview = New System.Windows.Forms.PictureBox()
        Me.btn_close = New System.Windows.Forms.Button()
        Me.tt_help = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblPrompt = New System.Windows.Forms.Label()
        CType(Me.pbPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lst_images
        '
        Me.lst_images.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lst_images.Location = New System.Drawing.Point(25, 247)
        Me.lst_images.Name = "lst_images"
        Me.lst_images.Size = New System.Drawing.Size(231, 43)
        Me.lst_images.TabIndex = 1
        Me.tt_help.SetToolTip(Me.lst_images, "The List of available images.")
        '
        'pbPreview
        '
        Me.pbPreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbPreview.BackColor = System.Drawing.SystemColors.Control
        Me.pbPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbPreview.Location = New System.Drawing.Point(16, 8)
        Me.pbPreview.Name = "pbPreview"
        Me.pbPreview.Size = New System.Drawing.Size(240, 216)
        Me.pbPreview.TabIndex = 17
        Me.pbPreview.TabStop = False
        Me.tt_help.SetToolTip(Me.pbPreview, "The selected image is drawn here. If the image is bigger than this window, it is " & _
                "scaled to fit. Otherwise the image is drawn its normal size.")
        '
        'btn_close
        '
        Me.btn_close.Location = New System.Drawing.Point(96, 296)
        Me.btn_close.Name = "btn_close"
        Me.btn_close.Size = New System.Drawing.Size(72, 24)
        Me.btn_close.TabIndex = 2
        Me.btn_close.Text = "Close"
        Me.tt_help.SetToolTip(Me.btn_close, "Closes the preview window.")
        '
        'lblPrompt
        '
        Me.lblPrompt.AutoSize = True
        Me.lblPrompt.Location = New System.Drawing.Point(13, 231)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(86, 13)
        Me.lblPrompt.TabIndex = 18
        Me.lblPrompt.Text = "Select an image:"
        '
        'frmImage_Preview
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(272, 334)
        Me.Controls.Add(Me.lblPrompt)
        Me.Controls.Add(Me.btn_close)
        Me.Controls.Add(Me.lst_images)
        Me.Controls.Add(Me.pbPreview)
        Me.Name = "frmImage_Preview"
        Me.Text = "Image_Preview"
        CType(Me.pbPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
