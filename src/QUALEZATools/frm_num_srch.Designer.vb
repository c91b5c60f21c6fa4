Partial Class frm_num_srch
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents rdo_manhls As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_both As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_sewer As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grp_type As System.Windows.Forms.GroupBox
    Friend WithEvents lbl_num As System.Windows.Forms.Label
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents Numeric_num As System.Windows.Forms.NumericUpDown
    Friend WithEvents tt_help As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frm_num_srch))
        Me.Numeric_num = New System.Windows.Forms.NumericUpDown
        Me.rdo_sewer = New System.Windows.Forms.RadioButton
        Me.rdo_manhls = New System.Windows.Forms.RadioButton
        Me.rdo_both = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.grp_type = New System.Windows.Forms.GroupBox
        Me.lbl_num = New System.Windows.Forms.Label
        Me.btn_ok = New System.Windows.Forms.Button
        Me.btn_cancel = New System.Windows.Forms.Button
        Me.tt_help = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.Numeric_num, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grp_type.SuspendLayout()
        Me.SuspendLayout()
        '
        'Numeric_num
        '
        Me.Numeric_num.Location = New System.Drawing.Point(16, 88)
        Me.Numeric_num.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.Numeric_num.Name = "Numeric_num"
        Me.Numeric_num.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Numeric_num.Size = New System.Drawing.Size(72, 20)
        Me.Numeric_num.TabIndex = 1
        Me.Numeric_num.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tt_help.SetToolTip(Me.Numeric_num, "The sewer number to search for")
        '
        'rdo_sewer
        '
        Me.rdo_sewer.Location = New System.Drawing.Point(8, 16)
        Me.rdo_sewer.Name = "rdo_sewer"
        Me.rdo_sewer.Size = New System.Drawing.Size(72, 16)
        Me.rdo_sewer.TabIndex = 2
        Me.rdo_sewer.TabStop = True
        Me.rdo_sewer.Text = "Sewers"
        Me.tt_help.SetToolTip(Me.rdo_sewer, "Indicates that we want to search for sewers")
        '
        'rdo_manhls
        '
        Me.rdo_manhls.Checked = True
        Me.rdo_manhls.Location = New System.Drawing.Point(8, 40)
        Me.rdo_manhls.Name = "rdo_manhls"
        Me.rdo_manhls.Size = New System.Drawing.Size(72, 16)
        Me.rdo_manhls.TabIndex = 3
        Me.rdo_manhls.TabStop = True
        Me.rdo_manhls.Text = "Manholes"
        Me.tt_help.SetToolTip(Me.rdo_manhls, "indicates that we want to search for manholes")
        '
        'rdo_both
        '
        Me.rdo_both.Location = New System.Drawing.Point(8, 64)
        Me.rdo_both.Name = "rdo_both"
        Me.rdo_both.Size = New System.Drawing.Size(48, 16)
        Me.rdo_both.TabIndex = 4
        Me.rdo_both.TabStop = True
        Me.rdo_both.Text = "Both"
        Me.tt_help.SetToolTip(Me.rdo_both, "Indicates that we want to search for sewers and manholes")
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 40)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Inidcate the Element Number and type:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grp_type
        '
        Me.grp_type.Controls.Add(Me.rdo_sewer)
        Me.grp_type.Controls.Add(Me.rdo_manhls)
        Me.grp_type.Controls.Add(Me.rdo_both)
        Me.grp_type.Location = New System.Drawing.Point(104, 56)
        Me.grp_type.Name = "grp_type"
        Me.grp_type.Size = New System.Drawing.Size(96, 96)
        Me.grp_type.TabIndex = 4
        Me.grp_type.TabStop = False
        Me.grp_type.Text = "Element Type"
        '
        'lbl_num
        '
        Me.lbl_num.Location = New System.Drawing.Point(16, 64)
        Me.lbl_num.Name = "lbl_num"
        Me.lbl_num.Size = New System.Drawing.Size(80, 16)
        Me.lbl_num.TabIndex = 5
        Me.lbl_num.Text = "Number"
        '
        'btn_ok
        '
        Me.btn_ok.Location = New System.Drawing.Point(40, 160)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(56, 24)
        Me.btn_ok.TabIndex = 5
        Me.btn_ok.Text = "Ok"
        '
        'btn_cancel
        '
        Me.btn_cancel.Location = New System.Drawing.Point(112, 160)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(56, 24)
        Me.btn_cancel.TabIndex = 6
        Me.btn_cancel.Text = "Cancel"
        '
        'frm_num_srch
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(216, 198)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.lbl_num)
        Me.Controls.Add(Me.grp_type)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Numeric_num)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_num_srch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Search For Element Number"
        CType(Me.Numeric_num, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grp_type.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
