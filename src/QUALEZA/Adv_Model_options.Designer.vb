<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Adv_Model_options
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
    Friend WithEvents Pnl_Generate As System.Windows.Forms.Panel
    Friend WithEvents Rdo_RptOff As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_Generate As System.Windows.Forms.Label
    Friend WithEvents MainMnu_Top As System.Windows.Forms.MainMenu
    Friend WithEvents chk_Manholes As System.Windows.Forms.CheckBox
    Friend WithEvents MnuDefaults As System.Windows.Forms.MenuItem
    Friend WithEvents Rdo_RptMultHTML As System.Windows.Forms.RadioButton
    Friend WithEvents Rdo_RptSngHTML As System.Windows.Forms.RadioButton
    Friend WithEvents chk_MnhlElev As System.Windows.Forms.CheckBox
    Friend WithEvents chk_MnhlHydro As System.Windows.Forms.CheckBox
    Friend WithEvents chk_basinInfo As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SewerElev As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SewerFlow As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Sewers As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SewerDim As System.Windows.Forms.CheckBox
    Friend WithEvents chk_ExInfo As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HGL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_EGL As System.Windows.Forms.CheckBox
    Friend WithEvents btn_OK As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents Pnl_Manholes As System.Windows.Forms.Panel
    Friend WithEvents Pnl_Sewers As System.Windows.Forms.Panel
    Friend WithEvents Pnl_Summary As System.Windows.Forms.Panel
    Friend WithEvents lbl_Manholes As System.Windows.Forms.Label
    Friend WithEvents lbl_sewers As System.Windows.Forms.Label
    Friend WithEvents lbl_summary As System.Windows.Forms.Label
    Friend WithEvents chk_FinalReport As System.Windows.Forms.CheckBox
    Friend WithEvents tt_help As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Adv_Model_options))
        Me.Pnl_Generate = New System.Windows.Forms.Panel
        Me.Rdo_RptMultHTML = New System.Windows.Forms.RadioButton
        Me.lbl_Generate = New System.Windows.Forms.Label
        Me.Rdo_RptOff = New System.Windows.Forms.RadioButton
        Me.Rdo_RptSngHTML = New System.Windows.Forms.RadioButton
        Me.Pnl_Manholes = New System.Windows.Forms.Panel
        Me.chk_MnhlElev = New System.Windows.Forms.CheckBox
        Me.chk_MnhlHydro = New System.Windows.Forms.CheckBox
        Me.chk_basinInfo = New System.Windows.Forms.CheckBox
        Me.chk_Manholes = New System.Windows.Forms.CheckBox
        Me.lbl_Manholes = New System.Windows.Forms.Label
        Me.MainMnu_Top = New System.Windows.Forms.MainMenu(Me.components)
        Me.MnuDefaults = New System.Windows.Forms.MenuItem
        Me.Pnl_Sewers = New System.Windows.Forms.Panel
        Me.chk_SewerElev = New System.Windows.Forms.CheckBox
        Me.chk_SewerFlow = New System.Windows.Forms.CheckBox
        Me.chk_Sewers = New System.Windows.Forms.CheckBox
        Me.chk_SewerDim = New System.Windows.Forms.CheckBox
        Me.lbl_sewers = New System.Windows.Forms.Label
        Me.Pnl_Summary = New System.Windows.Forms.Panel
        Me.chk_ExInfo = New System.Windows.Forms.CheckBox
        Me.chk_HGL = New System.Windows.Forms.CheckBox
        Me.chk_EGL = New System.Windows.Forms.CheckBox
        Me.lbl_summary = New System.Windows.Forms.Label
        Me.btn_OK = New System.Windows.Forms.Button
        Me.btn_cancel = New System.Windows.Forms.Button
        Me.tt_help = New System.Windows.Forms.ToolTip(Me.components)
        Me.chk_FinalReport = New System.Windows.Forms.CheckBox
        Me.Pnl_Generate.SuspendLayout()
        Me.Pnl_Manholes.SuspendLayout()
        Me.Pnl_Sewers.SuspendLayout()
        Me.Pnl_Summary.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pnl_Generate
        '
        Me.Pnl_Generate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pnl_Generate.Controls.Add(Me.Rdo_RptMultHTML)
        Me.Pnl_Generate.Controls.Add(Me.lbl_Generate)
        Me.Pnl_Generate.Controls.Add(Me.Rdo_RptOff)
        Me.Pnl_Generate.Controls.Add(Me.Rdo_RptSngHTML)
        Me.Pnl_Generate.Location = New System.Drawing.Point(6, 35)
        Me.Pnl_Generate.Name = "Pnl_Generate"
        Me.Pnl_Generate.Size = New System.Drawing.Size(432, 64)
        Me.Pnl_Generate.TabIndex = 0
        '
        'Rdo_RptMultHTML
        '
        Me.Rdo_RptMultHTML.Location = New System.Drawing.Point(176, 32)
        Me.Rdo_RptMultHTML.Name = "Rdo_RptMultHTML"
        Me.Rdo_RptMultHTML.Size = New System.Drawing.Size(152, 24)
        Me.Rdo_RptMultHTML.TabIndex = 2
        Me.Rdo_RptMultHTML.Text = "Multi-Page HTML Report"
        Me.tt_help.SetToolTip(Me.Rdo_RptMultHTML, "Generates a three-page HTML report")
        '
        'lbl_Generate
        '
        Me.lbl_Generate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Generate.Location = New System.Drawing.Point(152, 8)
        Me.lbl_Generate.Name = "lbl_Generate"
        Me.lbl_Generate.Size = New System.Drawing.Size(120, 16)
        Me.lbl_Generate.TabIndex = 3
        Me.lbl_Generate.Text = "Generate Report?"
        '
        'Rdo_RptOff
        '
        Me.Rdo_RptOff.Location = New System.Drawing.Point(336, 32)
        Me.Rdo_RptOff.Name = "Rdo_RptOff"
        Me.Rdo_RptOff.Size = New System.Drawing.Size(96, 24)
        Me.Rdo_RptOff.TabIndex = 3
        Me.Rdo_RptOff.Text = "No Report"
        Me.tt_help.SetToolTip(Me.Rdo_RptOff, "Does not Generate a Report")
        '
        'Rdo_RptSngHTML
        '
        Me.Rdo_RptSngHTML.Checked = True
        Me.Rdo_RptSngHTML.Location = New System.Drawing.Point(8, 32)
        Me.Rdo_RptSngHTML.Name = "Rdo_RptSngHTML"
        Me.Rdo_RptSngHTML.Size = New System.Drawing.Size(160, 24)
        Me.Rdo_RptSngHTML.TabIndex = 1
        Me.Rdo_RptSngHTML.TabStop = True
        Me.Rdo_RptSngHTML.Text = "Single-Page HTML Report"
        Me.tt_help.SetToolTip(Me.Rdo_RptSngHTML, "Generates a single page HTML report")
        '
        'Pnl_Manholes
        '
        Me.Pnl_Manholes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pnl_Manholes.Controls.Add(Me.chk_MnhlElev)
        Me.Pnl_Manholes.Controls.Add(Me.chk_MnhlHydro)
        Me.Pnl_Manholes.Controls.Add(Me.chk_basinInfo)
        Me.Pnl_Manholes.Controls.Add(Me.chk_Manholes)
        Me.Pnl_Manholes.Controls.Add(Me.lbl_Manholes)
        Me.Pnl_Manholes.Location = New System.Drawing.Point(6, 107)
        Me.Pnl_Manholes.Name = "Pnl_Manholes"
        Me.Pnl_Manholes.Size = New System.Drawing.Size(208, 136)
        Me.Pnl_Manholes.TabIndex = 1
        '
        'chk_MnhlElev
        '
        Me.chk_MnhlElev.Checked = True
        Me.chk_MnhlElev.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_MnhlElev.Location = New System.Drawing.Point(32, 104)
        Me.chk_MnhlElev.Name = "chk_MnhlElev"
        Me.chk_MnhlElev.Size = New System.Drawing.Size(160, 24)
        Me.chk_MnhlElev.TabIndex = 7
        Me.chk_MnhlElev.Text = "Report Manhole Elevations"
        Me.tt_help.SetToolTip(Me.chk_MnhlElev, "Displays manhole elevation information.")
        '
        'chk_MnhlHydro
        '
        Me.chk_MnhlHydro.Checked = True
        Me.chk_MnhlHydro.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_MnhlHydro.Location = New System.Drawing.Point(32, 80)
        Me.chk_MnhlHydro.Name = "chk_MnhlHydro"
        Me.chk_MnhlHydro.Size = New System.Drawing.Size(160, 24)
        Me.chk_MnhlHydro.TabIndex = 6
        Me.chk_MnhlHydro.Text = "Report Manhole Hydraulics"
        Me.tt_help.SetToolTip(Me.chk_MnhlHydro, "Displays manhole hydraulic data such as Peak Flow.")
        '
        'chk_basinInfo
        '
        Me.chk_basinInfo.Checked = True
        Me.chk_basinInfo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_basinInfo.Location = New System.Drawing.Point(32, 56)
        Me.chk_basinInfo.Name = "chk_basinInfo"
        Me.chk_basinInfo.Size = New System.Drawing.Size(176, 24)
        Me.chk_basinInfo.TabIndex = 5
        Me.chk_basinInfo.Text = "Report Sub Basin Information"
        Me.tt_help.SetToolTip(Me.chk_basinInfo, "Displays Sub Basin information such as rainfall intensity.")
        '
        'chk_Manholes
        '
        Me.chk_Manholes.Checked = True
        Me.chk_Manholes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Manholes.Location = New System.Drawing.Point(8, 32)
        Me.chk_Manholes.Name = "chk_Manholes"
        Me.chk_Manholes.Size = New System.Drawing.Size(168, 24)
        Me.chk_Manholes.TabIndex = 4
        Me.chk_Manholes.Text = "Report Manhole Information"
        Me.tt_help.SetToolTip(Me.chk_Manholes, "Indicates that manhole data will be displayed.")
        '
        'lbl_Manholes
        '
        Me.lbl_Manholes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Manholes.Location = New System.Drawing.Point(8, 8)
        Me.lbl_Manholes.Name = "lbl_Manholes"
        Me.lbl_Manholes.Size = New System.Drawing.Size(200, 16)
        Me.lbl_Manholes.TabIndex = 4
        Me.lbl_Manholes.Text = "Manhole Reports"
        '
        'MainMnu_Top
        '
        Me.MainMnu_Top.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MnuDefaults})
        '
        'MnuDefaults
        '
        Me.MnuDefaults.Index = 0
        Me.MnuDefaults.Text = "Restore Defaults"
        '
        'Pnl_Sewers
        '
        Me.Pnl_Sewers.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pnl_Sewers.Controls.Add(Me.chk_SewerElev)
        Me.Pnl_Sewers.Controls.Add(Me.chk_SewerFlow)
        Me.Pnl_Sewers.Controls.Add(Me.chk_Sewers)
        Me.Pnl_Sewers.Controls.Add(Me.chk_SewerDim)
        Me.Pnl_Sewers.Controls.Add(Me.lbl_sewers)
        Me.Pnl_Sewers.Location = New System.Drawing.Point(230, 107)
        Me.Pnl_Sewers.Name = "Pnl_Sewers"
        Me.Pnl_Sewers.Size = New System.Drawing.Size(208, 136)
        Me.Pnl_Sewers.TabIndex = 20
        '
        'chk_SewerElev
        '
        Me.chk_SewerElev.Checked = True
        Me.chk_SewerElev.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_SewerElev.Location = New System.Drawing.Point(24, 104)
        Me.chk_SewerElev.Name = "chk_SewerElev"
        Me.chk_SewerElev.Size = New System.Drawing.Size(152, 24)
        Me.chk_SewerElev.TabIndex = 11
        Me.chk_SewerElev.Text = "Report Sewer Elevations"
        Me.tt_help.SetToolTip(Me.chk_SewerElev, "Displays the sewer elevations for each sewer segment.")
        '
        'chk_SewerFlow
        '
        Me.chk_SewerFlow.Checked = True
        Me.chk_SewerFlow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_SewerFlow.Location = New System.Drawing.Point(24, 80)
        Me.chk_SewerFlow.Name = "chk_SewerFlow"
        Me.chk_SewerFlow.Size = New System.Drawing.Size(128, 24)
        Me.chk_SewerFlow.TabIndex = 10
        Me.chk_SewerFlow.Text = "Report Sewer Flows"
        Me.tt_help.SetToolTip(Me.chk_SewerFlow, "Displays the flow information for each sewer")
        '
        'chk_Sewers
        '
        Me.chk_Sewers.Checked = True
        Me.chk_Sewers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Sewers.Location = New System.Drawing.Point(8, 32)
        Me.chk_Sewers.Name = "chk_Sewers"
        Me.chk_Sewers.Size = New System.Drawing.Size(152, 24)
        Me.chk_Sewers.TabIndex = 8
        Me.chk_Sewers.Text = "Report Sewer Information"
        Me.tt_help.SetToolTip(Me.chk_Sewers, "Indicates that sewer information will be displayed.")
        '
        'chk_SewerDim
        '
        Me.chk_SewerDim.Checked = True
        Me.chk_SewerDim.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_SewerDim.Location = New System.Drawing.Point(24, 56)
        Me.chk_SewerDim.Name = "chk_SewerDim"
        Me.chk_SewerDim.Size = New System.Drawing.Size(160, 24)
        Me.chk_SewerDim.TabIndex = 9
        Me.chk_SewerDim.Text = "Report Sewer Sizing"
        Me.tt_help.SetToolTip(Me.chk_SewerDim, "Repirts the pipe dimensions for each sewer.")
        '
        'lbl_sewers
        '
        Me.lbl_sewers.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_sewers.Location = New System.Drawing.Point(8, 8)
        Me.lbl_sewers.Name = "lbl_sewers"
        Me.lbl_sewers.Size = New System.Drawing.Size(192, 16)
        Me.lbl_sewers.TabIndex = 4
        Me.lbl_sewers.Text = "Sewer Reports"
        '
        'Pnl_Summary
        '
        Me.Pnl_Summary.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pnl_Summary.Controls.Add(Me.chk_ExInfo)
        Me.Pnl_Summary.Controls.Add(Me.chk_HGL)
        Me.Pnl_Summary.Controls.Add(Me.chk_EGL)
        Me.Pnl_Summary.Controls.Add(Me.lbl_summary)
        Me.Pnl_Summary.Location = New System.Drawing.Point(94, 251)
        Me.Pnl_Summary.Name = "Pnl_Summary"
        Me.Pnl_Summary.Size = New System.Drawing.Size(256, 112)
        Me.Pnl_Summary.TabIndex = 21
        '
        'chk_ExInfo
        '
        Me.chk_ExInfo.Checked = True
        Me.chk_ExInfo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_ExInfo.Location = New System.Drawing.Point(16, 80)
        Me.chk_ExInfo.Name = "chk_ExInfo"
        Me.chk_ExInfo.Size = New System.Drawing.Size(200, 24)
        Me.chk_ExInfo.TabIndex = 14
        Me.chk_ExInfo.Text = "Report Earth Excavation Estimate"
        Me.tt_help.SetToolTip(Me.chk_ExInfo, "Calculates an estimate of the dirt removed")
        '
        'chk_HGL
        '
        Me.chk_HGL.Checked = True
        Me.chk_HGL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HGL.Location = New System.Drawing.Point(16, 32)
        Me.chk_HGL.Name = "chk_HGL"
        Me.chk_HGL.Size = New System.Drawing.Size(240, 24)
        Me.chk_HGL.TabIndex = 12
        Me.chk_HGL.Text = "Report Hydrauliuc Grade Line Information"
        Me.tt_help.SetToolTip(Me.chk_HGL, "Generates information about the hydraulic grade line.")
        '
        'chk_EGL
        '
        Me.chk_EGL.Checked = True
        Me.chk_EGL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_EGL.Location = New System.Drawing.Point(16, 56)
        Me.chk_EGL.Name = "chk_EGL"
        Me.chk_EGL.Size = New System.Drawing.Size(216, 24)
        Me.chk_EGL.TabIndex = 13
        Me.chk_EGL.Text = "Report Energy Gade Line Information"
        Me.tt_help.SetToolTip(Me.chk_EGL, "Displays information about the energy grade line.")
        '
        'lbl_summary
        '
        Me.lbl_summary.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_summary.Location = New System.Drawing.Point(8, 8)
        Me.lbl_summary.Name = "lbl_summary"
        Me.lbl_summary.Size = New System.Drawing.Size(240, 16)
        Me.lbl_summary.TabIndex = 4
        Me.lbl_summary.Text = "Summary Reports"
        '
        'btn_OK
        '
        Me.btn_OK.Location = New System.Drawing.Point(142, 371)
        Me.btn_OK.Name = "btn_OK"
        Me.btn_OK.Size = New System.Drawing.Size(72, 24)
        Me.btn_OK.TabIndex = 15
        Me.btn_OK.Text = "Ok"
        '
        'btn_cancel
        '
        Me.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_cancel.Location = New System.Drawing.Point(230, 371)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(72, 24)
        Me.btn_cancel.TabIndex = 16
        Me.btn_cancel.Text = "Cancel"
        '
        'chk_FinalReport
        '
        Me.chk_FinalReport.AutoSize = True
        Me.chk_FinalReport.Location = New System.Drawing.Point(15, 12)
        Me.chk_FinalReport.Name = "chk_FinalReport"
        Me.chk_FinalReport.Size = New System.Drawing.Size(118, 17)
        Me.chk_FinalReport.TabIndex = 22
        Me.chk_FinalReport.TabStop = True
        Me.chk_FinalReport.Text = "Final Design Report"
        Me.tt_help.SetToolTip(Me.chk_FinalReport, "Indicates that this is a final design report. Final reports have a special format" & _
                ".")
        Me.chk_FinalReport.UseVisualStyleBackColor = True
        '
        'Adv_Model_options
        '
        Me.AcceptButton = Me.btn_OK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btn_cancel
        Me.ClientSize = New System.Drawing.Size(444, 427)
        Me.Controls.Add(Me.chk_FinalReport)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_OK)
        Me.Controls.Add(Me.Pnl_Summary)
        Me.Controls.Add(Me.Pnl_Sewers)
        Me.Controls.Add(Me.Pnl_Manholes)
        Me.Controls.Add(Me.Pnl_Generate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMnu_Top
        Me.MinimumSize = New System.Drawing.Size(450, 480)
        Me.Name = "Adv_Model_options"
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Advanced Model Options"
        Me.Pnl_Generate.ResumeLayout(False)
        Me.Pnl_Manholes.ResumeLayout(False)
        Me.Pnl_Sewers.ResumeLayout(False)
        Me.Pnl_Summary.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
