<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dynamic_Validator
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

    Friend WithEvents Error_Msgs As System.Windows.Forms.ListBox
    Friend WithEvents Title As System.Windows.Forms.Label
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents Update_rate As System.Windows.Forms.Timer
    Friend WithEvents chk_Always_up As System.Windows.Forms.CheckBox
    Friend WithEvents Btn_Update As System.Windows.Forms.Button
    Friend WithEvents chk_reduce_output As System.Windows.Forms.CheckBox
    Friend WithEvents chk_only_sel As System.Windows.Forms.CheckBox
    Friend WithEvents chk_autoupdate As System.Windows.Forms.CheckBox
    Friend WithEvents tt_help As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dynamic_Validator))
        Me.Error_Msgs = New System.Windows.Forms.ListBox()
        Me.Title = New System.Windows.Forms.Label()
        Me.btn_ok = New System.Windows.Forms.Button()
        Me.Update_rate = New System.Windows.Forms.Timer(Me.components)
        Me.chk_Always_up = New System.Windows.Forms.CheckBox()
        Me.Btn_Update = New System.Windows.Forms.Button()
        Me.chk_reduce_output = New System.Windows.Forms.CheckBox()
        Me.chk_only_sel = New System.Windows.Forms.CheckBox()
        Me.chk_autoupdate = New System.Windows.Forms.CheckBox()
        Me.tt_help = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Error_Msgs
        '
        Me.Error_Msgs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Error_Msgs.BackColor = System.Drawing.SystemColors.Control
        Me.Error_Msgs.HorizontalScrollbar = True
        Me.Error_Msgs.Location = New System.Drawing.Point(8, 40)
        Me.Error_Msgs.Name = "Error_Msgs"
        Me.Error_Msgs.Size = New System.Drawing.Size(376, 355)
        Me.Error_Msgs.TabIndex = 0
        Me.Error_Msgs.TabStop = False
        Me.tt_help.SetToolTip(Me.Error_Msgs, "A list of errors for the current system")
        '
        'Title
        '
        Me.Title.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Title.Location = New System.Drawing.Point(8, 8)
        Me.Title.Name = "Title"
        Me.Title.Size = New System.Drawing.Size(320, 24)
        Me.Title.TabIndex = 1
        Me.Title.Text = "Validation results for the Selected Elements"
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Location = New System.Drawing.Point(320, 432)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(64, 24)
        Me.btn_ok.TabIndex = 2
        Me.btn_ok.Text = "Close"
        Me.tt_help.SetToolTip(Me.btn_ok, "Closes the validation window")
        '
        'Update_rate
        '
        Me.Update_rate.Interval = 1000
        '
        'chk_Always_up
        '
        Me.chk_Always_up.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chk_Always_up.Checked = True
        Me.chk_Always_up.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Always_up.Location = New System.Drawing.Point(16, 436)
        Me.chk_Always_up.Name = "chk_Always_up"
        Me.chk_Always_up.Size = New System.Drawing.Size(112, 16)
        Me.chk_Always_up.TabIndex = 5
        Me.chk_Always_up.Text = "Always on Top"
        Me.tt_help.SetToolTip(Me.chk_Always_up, "When checked, this window will always remain on top of all other windows")
        '
        'Btn_Update
        '
        Me.Btn_Update.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_Update.Location = New System.Drawing.Point(304, 400)
        Me.Btn_Update.Name = "Btn_Update"
        Me.Btn_Update.Size = New System.Drawing.Size(80, 24)
        Me.Btn_Update.TabIndex = 1
        Me.Btn_Update.Text = "Update Now"
        Me.tt_help.SetToolTip(Me.Btn_Update, "Forces the GUI to update")
        '
        'chk_reduce_output
        '
        Me.chk_reduce_output.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chk_reduce_output.Location = New System.Drawing.Point(168, 440)
        Me.chk_reduce_output.Name = "chk_reduce_output"
        Me.chk_reduce_output.Size = New System.Drawing.Size(112, 16)
        Me.chk_reduce_output.TabIndex = 6
        Me.chk_reduce_output.Text = "Reduce Output"
        Me.tt_help.SetToolTip(Me.chk_reduce_output, "When checked, the program will attempt to generalize errors (ie. ManholeSewer 1 h" & _
                "as errors)")
        '
        'chk_only_sel
        '
        Me.chk_only_sel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chk_only_sel.Location = New System.Drawing.Point(168, 408)
        Me.chk_only_sel.Name = "chk_only_sel"
        Me.chk_only_sel.Size = New System.Drawing.Size(128, 16)
        Me.chk_only_sel.TabIndex = 4
        Me.chk_only_sel.Text = "Only Selected Items"
        Me.tt_help.SetToolTip(Me.chk_only_sel, "When checked, only the items selected in QualeZa 2009 main window will be validat" & _
                "ed")
        '
        'chk_autoupdate
        '
        Me.chk_autoupdate.Location = New System.Drawing.Point(16, 408)
        Me.chk_autoupdate.Name = "chk_autoupdate"
        Me.chk_autoupdate.Size = New System.Drawing.Size(144, 16)
        Me.chk_autoupdate.TabIndex = 3
        Me.chk_autoupdate.Text = "Update Automatically"
        Me.tt_help.SetToolTip(Me.chk_autoupdate, "Inidcates whether the results will automatically update")
        '
        'Dynamic_Validator
        '
        Me.AcceptButton = Me.Btn_Update
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(392, 462)
        Me.Controls.Add(Me.chk_autoupdate)
        Me.Controls.Add(Me.chk_only_sel)
        Me.Controls.Add(Me.chk_reduce_output)
        Me.Controls.Add(Me.Btn_Update)
        Me.Controls.Add(Me.chk_Always_up)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.Title)
        Me.Controls.Add(Me.Error_Msgs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 200)
        Me.Name = "Dynamic_Validator"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Dynamic Validator"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
