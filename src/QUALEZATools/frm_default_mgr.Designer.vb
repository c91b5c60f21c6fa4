<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frm_default_mgr
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lbl_Title As System.Windows.Forms.Label
    Friend WithEvents pnl_title As System.Windows.Forms.Panel
    Friend WithEvents pnl_bottom As System.Windows.Forms.Panel
    Friend WithEvents btn_next As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frm_default_mgr))
        Me.lbl_Title = New System.Windows.Forms.Label
        Me.btn_next = New System.Windows.Forms.Button
        Me.pnl_title = New System.Windows.Forms.Panel
        Me.pnl_bottom = New System.Windows.Forms.Panel
        Me.btn_cancel = New System.Windows.Forms.Button
        Me.pnl_title.SuspendLayout()
        Me.pnl_bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbl_Title
        '
        Me.lbl_Title.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_Title.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Title.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Title.Location = New System.Drawing.Point(0, 0)
        Me.lbl_Title.Name = "lbl_Title"
        Me.lbl_Title.Size = New System.Drawing.Size(500, 48)
        Me.lbl_Title.TabIndex = 3
        Me.lbl_Title.Text = "What would you like to do?"
        Me.lbl_Title.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_next
        '
        Me.btn_next.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_next.BackColor = System.Drawing.SystemColors.Control
        Me.btn_next.Location = New System.Drawing.Point(416, 8)
        Me.btn_next.Name = "btn_next"
        Me.btn_next.Size = New System.Drawing.Size(72, 24)
        Me.btn_next.TabIndex = 1
        Me.btn_next.Text = "Next"
        '
        'pnl_title
        '
        Me.pnl_title.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnl_title.BackColor = System.Drawing.SystemColors.ControlLight
        Me.pnl_title.BackgroundImage = CType(resources.GetObject("pnl_title.BackgroundImage"), System.Drawing.Image)
        Me.pnl_title.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_title.Controls.Add(Me.lbl_Title)
        Me.pnl_title.Location = New System.Drawing.Point(0, 0)
        Me.pnl_title.Name = "pnl_title"
        Me.pnl_title.Size = New System.Drawing.Size(500, 50)
        Me.pnl_title.TabIndex = 6
        '
        'pnl_bottom
        '
        Me.pnl_bottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnl_bottom.BackColor = System.Drawing.SystemColors.ControlLight
        Me.pnl_bottom.BackgroundImage = CType(resources.GetObject("pnl_bottom.BackgroundImage"), System.Drawing.Image)
        Me.pnl_bottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_bottom.Controls.Add(Me.btn_cancel)
        Me.pnl_bottom.Controls.Add(Me.btn_next)
        Me.pnl_bottom.Location = New System.Drawing.Point(0, 425)
        Me.pnl_bottom.Name = "pnl_bottom"
        Me.pnl_bottom.Size = New System.Drawing.Size(500, 47)
        Me.pnl_bottom.TabIndex = 7
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.BackColor = System.Drawing.SystemColors.Control
        Me.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_cancel.Location = New System.Drawing.Point(8, 8)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(72, 24)
        Me.btn_cancel.TabIndex = 2
        Me.btn_cancel.Text = "Cancel"
        '
        'frm_default_mgr
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(494, 468)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnl_bottom)
        Me.Controls.Add(Me.pnl_title)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_default_mgr"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Defaults Wizard"
        Me.pnl_title.ResumeLayout(False)
        Me.pnl_bottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
