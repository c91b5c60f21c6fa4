<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTargetBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Ok_btn As System.Windows.Forms.Button
    Friend WithEvents Cancel_btn As System.Windows.Forms.Button
    Friend WithEvents txt_fname As System.Windows.Forms.TextBox
    Friend WithEvents Num_depth As System.Windows.Forms.NumericUpDown
    Friend WithEvents btn_selfile As System.Windows.Forms.Button
    Friend WithEvents lbl_number As System.Windows.Forms.Label
    Friend WithEvents lbl_fname As System.Windows.Forms.Label
    Friend WithEvents SFD_html As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FDLG_html As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents chkCommitFlows As System.Windows.Forms.CheckBox
    Friend WithEvents chkCommitSize As System.Windows.Forms.CheckBox
    Friend WithEvents tt_Help As System.Windows.Forms.ToolTip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTargetBox))
        Me.txt_fname = New System.Windows.Forms.TextBox
        Me.Ok_btn = New System.Windows.Forms.Button
        Me.Cancel_btn = New System.Windows.Forms.Button
        Me.Num_depth = New System.Windows.Forms.NumericUpDown
        Me.SFD_html = New System.Windows.Forms.SaveFileDialog
        Me.btn_selfile = New System.Windows.Forms.Button
        Me.lbl_number = New System.Windows.Forms.Label
        Me.lbl_fname = New System.Windows.Forms.Label
        Me.FDLG_html = New System.Windows.Forms.FolderBrowserDialog
        Me.tt_Help = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkCommitFlows = New System.Windows.Forms.CheckBox
        Me.chkCommitSize = New System.Windows.Forms.CheckBox
        CType(Me.Num_depth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txt_fname
        '
        Me.txt_fname.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_fname.BackColor = System.Drawing.SystemColors.Control
        Me.txt_fname.Enabled = False
        Me.txt_fname.Location = New System.Drawing.Point(8, 82)
        Me.txt_fname.Name = "txt_fname"
        Me.txt_fname.Size = New System.Drawing.Size(286, 20)
        Me.txt_fname.TabIndex = 0
        Me.txt_fname.TabStop = False
        Me.tt_Help.SetToolTip(Me.txt_fname, "The output filename/directory")
        Me.txt_fname.WordWrap = False
        '
        'Ok_btn
        '
        Me.Ok_btn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ok_btn.Location = New System.Drawing.Point(8, 157)
        Me.Ok_btn.Name = "Ok_btn"
        Me.Ok_btn.Size = New System.Drawing.Size(89, 24)
        Me.Ok_btn.TabIndex = 3
        Me.Ok_btn.Text = "Ok"
        Me.tt_Help.SetToolTip(Me.Ok_btn, "Continue Running the Model")
        '
        'Cancel_btn
        '
        Me.Cancel_btn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_btn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_btn.Location = New System.Drawing.Point(256, 157)
        Me.Cancel_btn.Name = "Cancel_btn"
        Me.Cancel_btn.Size = New System.Drawing.Size(70, 24)
        Me.Cancel_btn.TabIndex = 4
        Me.Cancel_btn.Text = "Cancel"
        Me.tt_Help.SetToolTip(Me.Cancel_btn, "Cancel the model run")
        '
        'Num_depth
        '
        Me.Num_depth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Num_depth.DecimalPlaces = 2
        Me.Num_depth.Location = New System.Drawing.Point(8, 40)
        Me.Num_depth.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.Num_depth.Minimum = New Decimal(New Integer() {10000, 0, 0, -2147483648})
        Me.Num_depth.Name = "Num_depth"
        Me.Num_depth.Size = New System.Drawing.Size(316, 20)
        Me.Num_depth.TabIndex = 1
        Me.Num_depth.Tag = "Initial Depth"
        Me.Num_depth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tt_Help.SetToolTip(Me.Num_depth, "The outfall depth at the system outfall (sewer number 0)")
        '
        'SFD_html
        '
        Me.SFD_html.DefaultExt = "htm"
        '
        'btn_selfile
        '
        Me.btn_selfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_selfile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_selfile.Location = New System.Drawing.Point(300, 82)
        Me.btn_selfile.Name = "btn_selfile"
        Me.btn_selfile.Size = New System.Drawing.Size(24, 23)
        Me.btn_selfile.TabIndex = 2
        Me.btn_selfile.Text = "..."
        Me.tt_Help.SetToolTip(Me.btn_selfile, "Change the output filename/directory")
        '
        'lbl_number
        '
        Me.lbl_number.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_number.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_number.Location = New System.Drawing.Point(8, 8)
        Me.lbl_number.Name = "lbl_number"
        Me.lbl_number.Size = New System.Drawing.Size(318, 16)
        Me.lbl_number.TabIndex = 8
        Me.lbl_number.Text = "System Outfall Tailwater Depth"
        Me.lbl_number.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_fname
        '
        Me.lbl_fname.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_fname.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_fname.Location = New System.Drawing.Point(16, 63)
        Me.lbl_fname.Name = "lbl_fname"
        Me.lbl_fname.Size = New System.Drawing.Size(302, 16)
        Me.lbl_fname.TabIndex = 9
        Me.lbl_fname.Text = "Output File"
        Me.lbl_fname.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkCommitFlows
        '
        Me.chkCommitFlows.AutoSize = True
        Me.chkCommitFlows.Location = New System.Drawing.Point(8, 111)
        Me.chkCommitFlows.Name = "chkCommitFlows"
        Me.chkCommitFlows.Size = New System.Drawing.Size(283, 17)
        Me.chkCommitFlows.TabIndex = 10
        Me.chkCommitFlows.Text = "Overwrite property grid zero flows with modeled results."
        Me.tt_Help.SetToolTip(Me.chkCommitFlows, "Overwrite property grid zero flows with modeled results.")
        Me.chkCommitFlows.UseVisualStyleBackColor = True
        '
        'chkCommitSize
        '
        Me.chkCommitSize.AutoSize = True
        Me.chkCommitSize.Location = New System.Drawing.Point(8, 134)
        Me.chkCommitSize.Name = "chkCommitSize"
        Me.chkCommitSize.Size = New System.Drawing.Size(322, 17)
        Me.chkCommitSize.TabIndex = 11
        Me.chkCommitSize.Text = "Overwrite property grid zero rise and span with modeled results."
        Me.tt_Help.SetToolTip(Me.chkCommitSize, "Overwrite property grid zero Rise and Span with modeled results.")
        Me.chkCommitSize.UseVisualStyleBackColor = True
        '
        'frmTargetBox
        '
        Me.AcceptButton = Me.Ok_btn
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.Cancel_btn
        Me.ClientSize = New System.Drawing.Size(334, 188)
        Me.Controls.Add(Me.chkCommitSize)
        Me.Controls.Add(Me.chkCommitFlows)
        Me.Controls.Add(Me.lbl_fname)
        Me.Controls.Add(Me.lbl_number)
        Me.Controls.Add(Me.btn_selfile)
        Me.Controls.Add(Me.Num_depth)
        Me.Controls.Add(Me.Cancel_btn)
        Me.Controls.Add(Me.Ok_btn)
        Me.Controls.Add(Me.txt_fname)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(340, 220)
        Me.MinimumSize = New System.Drawing.Size(340, 220)
        Me.Name = "frmTargetBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Model Parameters"
        Me.TopMost = True
        CType(Me.Num_depth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
