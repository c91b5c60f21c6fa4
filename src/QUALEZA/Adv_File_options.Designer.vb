<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Adv_File_options
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnl_Save As System.Windows.Forms.Panel
    Friend WithEvents lbl_Save As System.Windows.Forms.Label
    Friend WithEvents pnl_SaveRdoSel As System.Windows.Forms.Panel
    Friend WithEvents rdo_UseXML As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_SaveReqOnly As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_SaveReqAndSel As System.Windows.Forms.RadioButton
    Friend WithEvents pnl_Load As System.Windows.Forms.Panel
    Friend WithEvents pnl_LoadrdoSel As System.Windows.Forms.Panel
    Friend WithEvents rdo_LoadReqOnly As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_LoadReqAndSel As System.Windows.Forms.RadioButton
    Friend WithEvents pnl_LoadOpt As System.Windows.Forms.Panel
    Friend WithEvents lbl_LoadOpt As System.Windows.Forms.Label
    Friend WithEvents chk_LoadProf As System.Windows.Forms.CheckBox
    Friend WithEvents chk_LoadIMGL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_LoadFMOD As System.Windows.Forms.CheckBox
    Friend WithEvents chk_LoadEDSP As System.Windows.Forms.CheckBox
    Friend WithEvents chk_LoadGDSP As System.Windows.Forms.CheckBox
    Friend WithEvents chk_LoadFSAP As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_Load As System.Windows.Forms.Label
    Friend WithEvents chk_ValidateLoad As System.Windows.Forms.CheckBox
    Friend WithEvents chk_VerboseValidate As System.Windows.Forms.CheckBox
    Friend WithEvents btn_save As System.Windows.Forms.Button
    Friend WithEvents btn_Cancel As System.Windows.Forms.Button
    Friend WithEvents Mnu_RestDefaults As System.Windows.Forms.MenuItem
    Friend WithEvents MainMnu_Top As System.Windows.Forms.MainMenu
    Friend WithEvents Pnl_SaveOpt As System.Windows.Forms.Panel
    Friend WithEvents lbl_SaveOpt As System.Windows.Forms.Label
    Friend WithEvents chk_SavePROF As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SaveIMGL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SaveEDSP As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SaveGDSP As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SaveFSAP As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SaveFMOD As System.Windows.Forms.CheckBox
    Friend WithEvents tt_tooltip As System.Windows.Forms.ToolTip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Adv_File_options))
        Me.pnl_Save = New System.Windows.Forms.Panel
        Me.pnl_SaveRdoSel = New System.Windows.Forms.Panel
        Me.rdo_UseXML = New System.Windows.Forms.RadioButton
        Me.rdo_SaveReqOnly = New System.Windows.Forms.RadioButton
        Me.rdo_SaveReqAndSel = New System.Windows.Forms.RadioButton
        Me.Pnl_SaveOpt = New System.Windows.Forms.Panel
        Me.lbl_SaveOpt = New System.Windows.Forms.Label
        Me.chk_SavePROF = New System.Windows.Forms.CheckBox
        Me.chk_SaveIMGL = New System.Windows.Forms.CheckBox
        Me.chk_SaveFMOD = New System.Windows.Forms.CheckBox
        Me.chk_SaveEDSP = New System.Windows.Forms.CheckBox
        Me.chk_SaveGDSP = New System.Windows.Forms.CheckBox
        Me.chk_SaveFSAP = New System.Windows.Forms.CheckBox
        Me.lbl_Save = New System.Windows.Forms.Label
        Me.pnl_Load = New System.Windows.Forms.Panel
        Me.chk_VerboseValidate = New System.Windows.Forms.CheckBox
        Me.chk_ValidateLoad = New System.Windows.Forms.CheckBox
        Me.pnl_LoadrdoSel = New System.Windows.Forms.Panel
        Me.rdo_LoadReqOnly = New System.Windows.Forms.RadioButton
        Me.rdo_LoadReqAndSel = New System.Windows.Forms.RadioButton
        Me.pnl_LoadOpt = New System.Windows.Forms.Panel
        Me.lbl_LoadOpt = New System.Windows.Forms.Label
        Me.chk_LoadProf = New System.Windows.Forms.CheckBox
        Me.chk_LoadIMGL = New System.Windows.Forms.CheckBox
        Me.chk_LoadFMOD = New System.Windows.Forms.CheckBox
        Me.chk_LoadEDSP = New System.Windows.Forms.CheckBox
        Me.chk_LoadGDSP = New System.Windows.Forms.CheckBox
        Me.chk_LoadFSAP = New System.Windows.Forms.CheckBox
        Me.lbl_Load = New System.Windows.Forms.Label
        Me.btn_save = New System.Windows.Forms.Button
        Me.btn_Cancel = New System.Windows.Forms.Button
        Me.tt_tooltip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainMnu_Top = New System.Windows.Forms.MainMenu(Me.components)
        Me.Mnu_RestDefaults = New System.Windows.Forms.MenuItem
        Me.pnl_Save.SuspendLayout()
        Me.pnl_SaveRdoSel.SuspendLayout()
        Me.Pnl_SaveOpt.SuspendLayout()
        Me.pnl_Load.SuspendLayout()
        Me.pnl_LoadrdoSel.SuspendLayout()
        Me.pnl_LoadOpt.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnl_Save
        '
        Me.pnl_Save.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_Save.Controls.Add(Me.pnl_SaveRdoSel)
        Me.pnl_Save.Controls.Add(Me.Pnl_SaveOpt)
        Me.pnl_Save.Controls.Add(Me.lbl_Save)
        Me.pnl_Save.Location = New System.Drawing.Point(8, 8)
        Me.pnl_Save.Name = "pnl_Save"
        Me.pnl_Save.Size = New System.Drawing.Size(272, 472)
        Me.pnl_Save.TabIndex = 0
        '
        'pnl_SaveRdoSel
        '
        Me.pnl_SaveRdoSel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_SaveRdoSel.Controls.Add(Me.rdo_UseXML)
        Me.pnl_SaveRdoSel.Controls.Add(Me.rdo_SaveReqOnly)
        Me.pnl_SaveRdoSel.Controls.Add(Me.rdo_SaveReqAndSel)
        Me.pnl_SaveRdoSel.Location = New System.Drawing.Point(8, 32)
        Me.pnl_SaveRdoSel.Name = "pnl_SaveRdoSel"
        Me.pnl_SaveRdoSel.Size = New System.Drawing.Size(256, 88)
        Me.pnl_SaveRdoSel.TabIndex = 2
        Me.tt_tooltip.SetToolTip(Me.pnl_SaveRdoSel, "Save Type")
        '
        'rdo_UseXML
        '
        Me.rdo_UseXML.Location = New System.Drawing.Point(16, 60)
        Me.rdo_UseXML.Name = "rdo_UseXML"
        Me.rdo_UseXML.Size = New System.Drawing.Size(240, 16)
        Me.rdo_UseXML.TabIndex = 3
        Me.rdo_UseXML.Text = "Use XML (Not NeoQualeZa Compatible)"
        Me.tt_tooltip.SetToolTip(Me.rdo_UseXML, "Save Data in XML format.")
        '
        'rdo_SaveReqOnly
        '
        Me.rdo_SaveReqOnly.Location = New System.Drawing.Point(16, 36)
        Me.rdo_SaveReqOnly.Name = "rdo_SaveReqOnly"
        Me.rdo_SaveReqOnly.Size = New System.Drawing.Size(192, 16)
        Me.rdo_SaveReqOnly.TabIndex = 2
        Me.rdo_SaveReqOnly.Text = "Save Required Data Only"
        Me.tt_tooltip.SetToolTip(Me.rdo_SaveReqOnly, "Save required data only.")
        '
        'rdo_SaveReqAndSel
        '
        Me.rdo_SaveReqAndSel.Checked = True
        Me.rdo_SaveReqAndSel.Location = New System.Drawing.Point(16, 12)
        Me.rdo_SaveReqAndSel.Name = "rdo_SaveReqAndSel"
        Me.rdo_SaveReqAndSel.Size = New System.Drawing.Size(240, 16)
        Me.rdo_SaveReqAndSel.TabIndex = 1
        Me.rdo_SaveReqAndSel.TabStop = True
        Me.rdo_SaveReqAndSel.Text = "Save Required Data and Selected Options"
        Me.tt_tooltip.SetToolTip(Me.rdo_SaveReqAndSel, "Save required and selected options.")
        '
        'Pnl_SaveOpt
        '
        Me.Pnl_SaveOpt.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Pnl_SaveOpt.Controls.Add(Me.lbl_SaveOpt)
        Me.Pnl_SaveOpt.Controls.Add(Me.chk_SavePROF)
        Me.Pnl_SaveOpt.Controls.Add(Me.chk_SaveIMGL)
        Me.Pnl_SaveOpt.Controls.Add(Me.chk_SaveFMOD)
        Me.Pnl_SaveOpt.Controls.Add(Me.chk_SaveEDSP)
        Me.Pnl_SaveOpt.Controls.Add(Me.chk_SaveGDSP)
        Me.Pnl_SaveOpt.Controls.Add(Me.chk_SaveFSAP)
        Me.Pnl_SaveOpt.Location = New System.Drawing.Point(8, 128)
        Me.Pnl_SaveOpt.Name = "Pnl_SaveOpt"
        Me.Pnl_SaveOpt.Size = New System.Drawing.Size(248, 336)
        Me.Pnl_SaveOpt.TabIndex = 1
        Me.tt_tooltip.SetToolTip(Me.Pnl_SaveOpt, "Save Options")
        '
        'lbl_SaveOpt
        '
        Me.lbl_SaveOpt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_SaveOpt.Location = New System.Drawing.Point(8, 16)
        Me.lbl_SaveOpt.Name = "lbl_SaveOpt"
        Me.lbl_SaveOpt.Size = New System.Drawing.Size(208, 16)
        Me.lbl_SaveOpt.TabIndex = 15
        Me.lbl_SaveOpt.Text = "Save- Optional Data"
        '
        'chk_SavePROF
        '
        Me.chk_SavePROF.Checked = True
        Me.chk_SavePROF.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_SavePROF.Location = New System.Drawing.Point(48, 174)
        Me.chk_SavePROF.Name = "chk_SavePROF"
        Me.chk_SavePROF.Size = New System.Drawing.Size(96, 24)
        Me.chk_SavePROF.TabIndex = 8
        Me.chk_SavePROF.Text = "Save Profiles"
        Me.tt_tooltip.SetToolTip(Me.chk_SavePROF, "Indicates whether profiles, if present, will be saved.")
        '
        'chk_SaveIMGL
        '
        Me.chk_SaveIMGL.Checked = True
        Me.chk_SaveIMGL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_SaveIMGL.Location = New System.Drawing.Point(48, 208)
        Me.chk_SaveIMGL.Name = "chk_SaveIMGL"
        Me.chk_SaveIMGL.Size = New System.Drawing.Size(184, 24)
        Me.chk_SaveIMGL.TabIndex = 9
        Me.chk_SaveIMGL.Text = "Save Background Image Data"
        Me.tt_tooltip.SetToolTip(Me.chk_SaveIMGL, "Indicates whether background information, such as image size and filename, will b" & _
                "e saved.")
        '
        'chk_SaveFMOD
        '
        Me.chk_SaveFMOD.Checked = True
        Me.chk_SaveFMOD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_SaveFMOD.Location = New System.Drawing.Point(48, 144)
        Me.chk_SaveFMOD.Name = "chk_SaveFMOD"
        Me.chk_SaveFMOD.Size = New System.Drawing.Size(152, 24)
        Me.chk_SaveFMOD.TabIndex = 7
        Me.chk_SaveFMOD.Text = "Save Model Results Data"
        Me.tt_tooltip.SetToolTip(Me.chk_SaveFMOD, "Indicates whether model results, if present, will be saved")
        '
        'chk_SaveEDSP
        '
        Me.chk_SaveEDSP.Checked = True
        Me.chk_SaveEDSP.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_SaveEDSP.Location = New System.Drawing.Point(48, 104)
        Me.chk_SaveEDSP.Name = "chk_SaveEDSP"
        Me.chk_SaveEDSP.Size = New System.Drawing.Size(184, 32)
        Me.chk_SaveEDSP.TabIndex = 6
        Me.chk_SaveEDSP.Text = "Save Element Level Display Properties"
        Me.tt_tooltip.SetToolTip(Me.chk_SaveEDSP, "Indicates whether element display properties, such as color and line weight, will" & _
                " be saved.")
        '
        'chk_SaveGDSP
        '
        Me.chk_SaveGDSP.Checked = True
        Me.chk_SaveGDSP.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_SaveGDSP.Location = New System.Drawing.Point(48, 72)
        Me.chk_SaveGDSP.Name = "chk_SaveGDSP"
        Me.chk_SaveGDSP.Size = New System.Drawing.Size(184, 24)
        Me.chk_SaveGDSP.TabIndex = 5
        Me.chk_SaveGDSP.Text = "Save Global Display Properties"
        Me.tt_tooltip.SetToolTip(Me.chk_SaveGDSP, "Indicates whether Global display parameters, such as background color, will be sa" & _
                "ved.")
        '
        'chk_SaveFSAP
        '
        Me.chk_SaveFSAP.Checked = True
        Me.chk_SaveFSAP.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_SaveFSAP.Location = New System.Drawing.Point(16, 40)
        Me.chk_SaveFSAP.Name = "chk_SaveFSAP"
        Me.chk_SaveFSAP.Size = New System.Drawing.Size(225, 24)
        Me.chk_SaveFSAP.TabIndex = 4
        Me.chk_SaveFSAP.Text = "Save QualeZa 2009 Specific Data"
        Me.tt_tooltip.SetToolTip(Me.chk_SaveFSAP, "Indicates whether QualeZa 2009 specific informations, including icon positions, wi" & _
                "ll be saved.")
        '
        'lbl_Save
        '
        Me.lbl_Save.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Save.Location = New System.Drawing.Point(16, 8)
        Me.lbl_Save.Name = "lbl_Save"
        Me.lbl_Save.Size = New System.Drawing.Size(160, 24)
        Me.lbl_Save.TabIndex = 0
        Me.lbl_Save.Text = "Save Options"
        '
        'pnl_Load
        '
        Me.pnl_Load.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_Load.Controls.Add(Me.chk_VerboseValidate)
        Me.pnl_Load.Controls.Add(Me.chk_ValidateLoad)
        Me.pnl_Load.Controls.Add(Me.pnl_LoadrdoSel)
        Me.pnl_Load.Controls.Add(Me.pnl_LoadOpt)
        Me.pnl_Load.Controls.Add(Me.lbl_Load)
        Me.pnl_Load.Location = New System.Drawing.Point(288, 8)
        Me.pnl_Load.Name = "pnl_Load"
        Me.pnl_Load.Size = New System.Drawing.Size(272, 472)
        Me.pnl_Load.TabIndex = 1
        '
        'chk_VerboseValidate
        '
        Me.chk_VerboseValidate.Location = New System.Drawing.Point(40, 128)
        Me.chk_VerboseValidate.Name = "chk_VerboseValidate"
        Me.chk_VerboseValidate.Size = New System.Drawing.Size(192, 24)
        Me.chk_VerboseValidate.TabIndex = 14
        Me.chk_VerboseValidate.Text = "Verbose Validation Output"
        '
        'chk_ValidateLoad
        '
        Me.chk_ValidateLoad.Checked = True
        Me.chk_ValidateLoad.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_ValidateLoad.Location = New System.Drawing.Point(24, 104)
        Me.chk_ValidateLoad.Name = "chk_ValidateLoad"
        Me.chk_ValidateLoad.Size = New System.Drawing.Size(192, 24)
        Me.chk_ValidateLoad.TabIndex = 13
        Me.chk_ValidateLoad.Text = "ValidateData after loading"
        '
        'pnl_LoadrdoSel
        '
        Me.pnl_LoadrdoSel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_LoadrdoSel.Controls.Add(Me.rdo_LoadReqOnly)
        Me.pnl_LoadrdoSel.Controls.Add(Me.rdo_LoadReqAndSel)
        Me.pnl_LoadrdoSel.Location = New System.Drawing.Point(8, 32)
        Me.pnl_LoadrdoSel.Name = "pnl_LoadrdoSel"
        Me.pnl_LoadrdoSel.Size = New System.Drawing.Size(256, 64)
        Me.pnl_LoadrdoSel.TabIndex = 2
        Me.tt_tooltip.SetToolTip(Me.pnl_LoadrdoSel, "Load Type")
        '
        'rdo_LoadReqOnly
        '
        Me.rdo_LoadReqOnly.Location = New System.Drawing.Point(16, 36)
        Me.rdo_LoadReqOnly.Name = "rdo_LoadReqOnly"
        Me.rdo_LoadReqOnly.Size = New System.Drawing.Size(192, 16)
        Me.rdo_LoadReqOnly.TabIndex = 12
        Me.rdo_LoadReqOnly.Text = "Load Required Data Only"
        '
        'rdo_LoadReqAndSel
        '
        Me.rdo_LoadReqAndSel.Checked = True
        Me.rdo_LoadReqAndSel.Location = New System.Drawing.Point(16, 12)
        Me.rdo_LoadReqAndSel.Name = "rdo_LoadReqAndSel"
        Me.rdo_LoadReqAndSel.Size = New System.Drawing.Size(240, 16)
        Me.rdo_LoadReqAndSel.TabIndex = 11
        Me.rdo_LoadReqAndSel.TabStop = True
        Me.rdo_LoadReqAndSel.Text = "Load Required Data and Selected Options"
        '
        'pnl_LoadOpt
        '
        Me.pnl_LoadOpt.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnl_LoadOpt.Controls.Add(Me.lbl_LoadOpt)
        Me.pnl_LoadOpt.Controls.Add(Me.chk_LoadProf)
        Me.pnl_LoadOpt.Controls.Add(Me.chk_LoadIMGL)
        Me.pnl_LoadOpt.Controls.Add(Me.chk_LoadFMOD)
        Me.pnl_LoadOpt.Controls.Add(Me.chk_LoadEDSP)
        Me.pnl_LoadOpt.Controls.Add(Me.chk_LoadGDSP)
        Me.pnl_LoadOpt.Controls.Add(Me.chk_LoadFSAP)
        Me.pnl_LoadOpt.Location = New System.Drawing.Point(8, 160)
        Me.pnl_LoadOpt.Name = "pnl_LoadOpt"
        Me.pnl_LoadOpt.Size = New System.Drawing.Size(248, 304)
        Me.pnl_LoadOpt.TabIndex = 1
        '
        'lbl_LoadOpt
        '
        Me.lbl_LoadOpt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_LoadOpt.Location = New System.Drawing.Point(8, 8)
        Me.lbl_LoadOpt.Name = "lbl_LoadOpt"
        Me.lbl_LoadOpt.Size = New System.Drawing.Size(208, 16)
        Me.lbl_LoadOpt.TabIndex = 15
        Me.lbl_LoadOpt.Text = "Load- Optional Data"
        '
        'chk_LoadProf
        '
        Me.chk_LoadProf.Checked = True
        Me.chk_LoadProf.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_LoadProf.Location = New System.Drawing.Point(56, 166)
        Me.chk_LoadProf.Name = "chk_LoadProf"
        Me.chk_LoadProf.Size = New System.Drawing.Size(96, 24)
        Me.chk_LoadProf.TabIndex = 19
        Me.chk_LoadProf.Text = "Load Profiles"
        '
        'chk_LoadIMGL
        '
        Me.chk_LoadIMGL.Checked = True
        Me.chk_LoadIMGL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_LoadIMGL.Location = New System.Drawing.Point(56, 200)
        Me.chk_LoadIMGL.Name = "chk_LoadIMGL"
        Me.chk_LoadIMGL.Size = New System.Drawing.Size(184, 24)
        Me.chk_LoadIMGL.TabIndex = 20
        Me.chk_LoadIMGL.Text = "Load Background Image Data"
        '
        'chk_LoadFMOD
        '
        Me.chk_LoadFMOD.Checked = True
        Me.chk_LoadFMOD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_LoadFMOD.Location = New System.Drawing.Point(56, 136)
        Me.chk_LoadFMOD.Name = "chk_LoadFMOD"
        Me.chk_LoadFMOD.Size = New System.Drawing.Size(152, 24)
        Me.chk_LoadFMOD.TabIndex = 18
        Me.chk_LoadFMOD.Text = "Load Model Results Data"
        '
        'chk_LoadEDSP
        '
        Me.chk_LoadEDSP.Checked = True
        Me.chk_LoadEDSP.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_LoadEDSP.Location = New System.Drawing.Point(56, 96)
        Me.chk_LoadEDSP.Name = "chk_LoadEDSP"
        Me.chk_LoadEDSP.Size = New System.Drawing.Size(184, 32)
        Me.chk_LoadEDSP.TabIndex = 17
        Me.chk_LoadEDSP.Text = "Load Element Level Display Properties"
        '
        'chk_LoadGDSP
        '
        Me.chk_LoadGDSP.Checked = True
        Me.chk_LoadGDSP.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_LoadGDSP.Location = New System.Drawing.Point(56, 64)
        Me.chk_LoadGDSP.Name = "chk_LoadGDSP"
        Me.chk_LoadGDSP.Size = New System.Drawing.Size(184, 24)
        Me.chk_LoadGDSP.TabIndex = 16
        Me.chk_LoadGDSP.Text = "Load Global Display Properties"
        '
        'chk_LoadFSAP
        '
        Me.chk_LoadFSAP.Checked = True
        Me.chk_LoadFSAP.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_LoadFSAP.Location = New System.Drawing.Point(24, 32)
        Me.chk_LoadFSAP.Name = "chk_LoadFSAP"
        Me.chk_LoadFSAP.Size = New System.Drawing.Size(216, 24)
        Me.chk_LoadFSAP.TabIndex = 15
        Me.chk_LoadFSAP.Text = "Load QualeZa 2009 Specific Data"
        '
        'lbl_Load
        '
        Me.lbl_Load.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Load.Location = New System.Drawing.Point(16, 8)
        Me.lbl_Load.Name = "lbl_Load"
        Me.lbl_Load.Size = New System.Drawing.Size(160, 24)
        Me.lbl_Load.TabIndex = 0
        Me.lbl_Load.Text = "Load Options"
        '
        'btn_save
        '
        Me.btn_save.Location = New System.Drawing.Point(216, 488)
        Me.btn_save.Name = "btn_save"
        Me.btn_save.Size = New System.Drawing.Size(64, 24)
        Me.btn_save.TabIndex = 22
        Me.btn_save.Text = "Ok"
        Me.tt_tooltip.SetToolTip(Me.btn_save, "Saves any changes, and closes the window.")
        '
        'btn_Cancel
        '
        Me.btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_Cancel.Location = New System.Drawing.Point(288, 488)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(64, 24)
        Me.btn_Cancel.TabIndex = 32
        Me.btn_Cancel.Text = "Cancel"
        Me.tt_tooltip.SetToolTip(Me.btn_Cancel, "Cancels any changes and closes the window.")
        '
        'MainMnu_Top
        '
        Me.MainMnu_Top.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Mnu_RestDefaults})
        '
        'Mnu_RestDefaults
        '
        Me.Mnu_RestDefaults.Index = 0
        Me.Mnu_RestDefaults.Text = "Restore Defaults"
        '
        'Adv_File_options
        '
        Me.AcceptButton = Me.btn_save
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btn_Cancel
        Me.ClientSize = New System.Drawing.Size(568, 520)
        Me.Controls.Add(Me.btn_Cancel)
        Me.Controls.Add(Me.btn_save)
        Me.Controls.Add(Me.pnl_Load)
        Me.Controls.Add(Me.pnl_Save)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMnu_Top
        Me.MinimizeBox = False
        Me.Name = "Adv_File_options"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Advanced File Options"
        Me.pnl_Save.ResumeLayout(False)
        Me.pnl_SaveRdoSel.ResumeLayout(False)
        Me.Pnl_SaveOpt.ResumeLayout(False)
        Me.pnl_Load.ResumeLayout(False)
        Me.pnl_LoadrdoSel.ResumeLayout(False)
        Me.pnl_LoadOpt.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
