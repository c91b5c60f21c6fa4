Partial Class frmVIS
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVIS))
        Me.sbMain = New System.Windows.Forms.StatusBar
        Me.pnMainStatus = New System.Windows.Forms.StatusBarPanel
        Me.tbTop = New System.Windows.Forms.ToolBar
        Me.tbbNew = New System.Windows.Forms.ToolBarButton
        Me.tbbOpen = New System.Windows.Forms.ToolBarButton
        Me.tbbSave = New System.Windows.Forms.ToolBarButton
        Me.tbbPrint = New System.Windows.Forms.ToolBarButton
        Me.tbbTopSep1 = New System.Windows.Forms.ToolBarButton
        Me.tbbCut = New System.Windows.Forms.ToolBarButton
        Me.tbbCopy = New System.Windows.Forms.ToolBarButton
        Me.tbbPaste = New System.Windows.Forms.ToolBarButton
        Me.tbbTopSep2 = New System.Windows.Forms.ToolBarButton
        Me.tbbUndo = New System.Windows.Forms.ToolBarButton
        Me.tbbRedo = New System.Windows.Forms.ToolBarButton
        Me.tbbTopSep3 = New System.Windows.Forms.ToolBarButton
        Me.tbbBgimg = New System.Windows.Forms.ToolBarButton
        Me.tbbTopSep4 = New System.Windows.Forms.ToolBarButton
        Me.tbbHelp = New System.Windows.Forms.ToolBarButton
        Me.il_tbTop = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlToolBox = New System.Windows.Forms.Panel
        Me.pnlToolBoxToolBar = New System.Windows.Forms.Panel
        Me.tbTools = New System.Windows.Forms.ToolBar
        Me.tbbSelect = New System.Windows.Forms.ToolBarButton
        Me.tbbPan = New System.Windows.Forms.ToolBarButton
        Me.tbbLineElements = New System.Windows.Forms.ToolBarButton
        Me.tbbRectLineElements = New System.Windows.Forms.ToolBarButton
        Me.il_tbTools = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlToolBoxLabel = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlPalette = New System.Windows.Forms.Panel
        Me.pbPalette = New System.Windows.Forms.PictureBox
        Me.vscrPan = New System.Windows.Forms.VScrollBar
        Me.hscrPan = New System.Windows.Forms.HScrollBar
        Me.TopMenus = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuOpen = New System.Windows.Forms.MenuItem
        Me.mnuSave = New System.Windows.Forms.MenuItem
        Me.mnuSaveAs = New System.Windows.Forms.MenuItem
        Me.mnuSep = New System.Windows.Forms.MenuItem
        Me.mnuImport = New System.Windows.Forms.MenuItem
        Me.mnuExport = New System.Windows.Forms.MenuItem
        Me.mnuExportLegacy = New System.Windows.Forms.MenuItem
        Me.mnuExportImage = New System.Windows.Forms.MenuItem
        Me.mnuSep1 = New System.Windows.Forms.MenuItem
        Me.mnuPrintLayout = New System.Windows.Forms.MenuItem
        Me.mnuPrintProperties = New System.Windows.Forms.MenuItem
        Me.mnuSep2 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuEdit = New System.Windows.Forms.MenuItem
        Me.mnuCut = New System.Windows.Forms.MenuItem
        Me.mnuCopy = New System.Windows.Forms.MenuItem
        Me.mnuPaste = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuUndo = New System.Windows.Forms.MenuItem
        Me.mnuRedo = New System.Windows.Forms.MenuItem
        Me.mnuChkPoint = New System.Windows.Forms.MenuItem
        Me.mnuRestoreChkPoint = New System.Windows.Forms.MenuItem
        Me.mnuSepEdit1 = New System.Windows.Forms.MenuItem
        Me.mnuSelectAll = New System.Windows.Forms.MenuItem
        Me.mnuDelete = New System.Windows.Forms.MenuItem
        Me.mnuSepEdit2 = New System.Windows.Forms.MenuItem
        Me.mnuSelectLikeCurrent = New System.Windows.Forms.MenuItem
        Me.mnuView = New System.Windows.Forms.MenuItem
        Me.mnuZoomIn = New System.Windows.Forms.MenuItem
        Me.mnuZoomOut = New System.Windows.Forms.MenuItem
        Me.mnuZoomNormal = New System.Windows.Forms.MenuItem
        Me.mnuSepView = New System.Windows.Forms.MenuItem
        Me.mnuRefresh = New System.Windows.Forms.MenuItem
        Me.mnuOptions = New System.Windows.Forms.MenuItem
        Me.mnuModelList = New System.Windows.Forms.MenuItem
        Me.mnu_backgnd = New System.Windows.Forms.MenuItem
        Me.munitem_manageimages = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuHelpContents = New System.Windows.Forms.MenuItem
        Me.mnuHelpSep = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.codOpen = New System.Windows.Forms.OpenFileDialog
        Me.csdSave = New System.Windows.Forms.SaveFileDialog
        Me.cppdPreview = New System.Windows.Forms.PrintPreviewDialog
        Me.cpdPrint = New System.Windows.Forms.PrintDialog
        Me.pdLayout = New System.Drawing.Printing.PrintDocument
        Me.pdProperties = New System.Drawing.Printing.PrintDocument
        Me.pnlValidate = New System.Windows.Forms.Panel
        Me.pnlValidateMain = New System.Windows.Forms.Panel
        Me.lstValidate = New System.Windows.Forms.ListBox
        Me.pnlValidateTitle = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdHideValidate = New System.Windows.Forms.Button
        Me.spnlMain = New System.Windows.Forms.SplitContainer
        Me.spnlValidate = New System.Windows.Forms.SplitContainer
        Me.spnlToolbox = New System.Windows.Forms.SplitContainer
        Me.pgProperties = New OpenPGrid.OpenPGrid
        CType(Me.pnMainStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlToolBox.SuspendLayout()
        Me.pnlToolBoxToolBar.SuspendLayout()
        Me.pnlToolBoxLabel.SuspendLayout()
        Me.pnlPalette.SuspendLayout()
        CType(Me.pbPalette, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlValidate.SuspendLayout()
        Me.pnlValidateMain.SuspendLayout()
        Me.pnlValidateTitle.SuspendLayout()
        Me.spnlMain.Panel1.SuspendLayout()
        Me.spnlMain.Panel2.SuspendLayout()
        Me.spnlMain.SuspendLayout()
        Me.spnlValidate.Panel1.SuspendLayout()
        Me.spnlValidate.Panel2.SuspendLayout()
        Me.spnlValidate.SuspendLayout()
        Me.spnlToolbox.Panel1.SuspendLayout()
        Me.spnlToolbox.Panel2.SuspendLayout()
        Me.spnlToolbox.SuspendLayout()
        Me.SuspendLayout()
        '
        'sbMain
        '
        Me.sbMain.Location = New System.Drawing.Point(0, 115)
        Me.sbMain.Name = "sbMain"
        Me.sbMain.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.pnMainStatus})
        Me.sbMain.ShowPanels = True
        Me.sbMain.Size = New System.Drawing.Size(688, 22)
        Me.sbMain.TabIndex = 1
        '
        'pnMainStatus
        '
        Me.pnMainStatus.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.pnMainStatus.Name = "pnMainStatus"
        Me.pnMainStatus.Text = "Loading..."
        Me.pnMainStatus.Width = 671
        '
        'tbTop
        '
        Me.tbTop.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbNew, Me.tbbOpen, Me.tbbSave, Me.tbbPrint, Me.tbbTopSep1, Me.tbbCut, Me.tbbCopy, Me.tbbPaste, Me.tbbTopSep2, Me.tbbUndo, Me.tbbRedo, Me.tbbTopSep3, Me.tbbBgimg, Me.tbbTopSep4, Me.tbbHelp})
        Me.tbTop.ButtonSize = New System.Drawing.Size(22, 22)
        Me.tbTop.DropDownArrows = True
        Me.tbTop.ImageList = Me.il_tbTop
        Me.tbTop.Location = New System.Drawing.Point(0, 0)
        Me.tbTop.Name = "tbTop"
        Me.tbTop.ShowToolTips = True
        Me.tbTop.Size = New System.Drawing.Size(688, 28)
        Me.tbTop.TabIndex = 2
        '
        'tbbNew
        '
        Me.tbbNew.ImageIndex = 0
        Me.tbbNew.Name = "tbbNew"
        Me.tbbNew.ToolTipText = "New System"
        '
        'tbbOpen
        '
        Me.tbbOpen.ImageIndex = 1
        Me.tbbOpen.Name = "tbbOpen"
        Me.tbbOpen.ToolTipText = "Open Existing System"
        '
        'tbbSave
        '
        Me.tbbSave.ImageIndex = 2
        Me.tbbSave.Name = "tbbSave"
        Me.tbbSave.ToolTipText = "Save Current System"
        '
        'tbbPrint
        '
        Me.tbbPrint.ImageIndex = 3
        Me.tbbPrint.Name = "tbbPrint"
        Me.tbbPrint.ToolTipText = "Print Current System"
        '
        'tbbTopSep1
        '
        Me.tbbTopSep1.Name = "tbbTopSep1"
        Me.tbbTopSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbCut
        '
        Me.tbbCut.Enabled = False
        Me.tbbCut.ImageIndex = 4
        Me.tbbCut.Name = "tbbCut"
        Me.tbbCut.ToolTipText = "Cut"
        '
        'tbbCopy
        '
        Me.tbbCopy.Enabled = False
        Me.tbbCopy.ImageIndex = 5
        Me.tbbCopy.Name = "tbbCopy"
        Me.tbbCopy.ToolTipText = "Copy"
        '
        'tbbPaste
        '
        Me.tbbPaste.Enabled = False
        Me.tbbPaste.ImageIndex = 6
        Me.tbbPaste.Name = "tbbPaste"
        Me.tbbPaste.ToolTipText = "Paste"
        '
        'tbbTopSep2
        '
        Me.tbbTopSep2.Name = "tbbTopSep2"
        Me.tbbTopSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbUndo
        '
        Me.tbbUndo.Enabled = False
        Me.tbbUndo.ImageIndex = 7
        Me.tbbUndo.Name = "tbbUndo"
        Me.tbbUndo.ToolTipText = "Undo"
        '
        'tbbRedo
        '
        Me.tbbRedo.Enabled = False
        Me.tbbRedo.ImageIndex = 8
        Me.tbbRedo.Name = "tbbRedo"
        Me.tbbRedo.ToolTipText = "Redo"
        '
        'tbbTopSep3
        '
        Me.tbbTopSep3.Name = "tbbTopSep3"
        Me.tbbTopSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbBgimg
        '
        Me.tbbBgimg.ImageIndex = 10
        Me.tbbBgimg.Name = "tbbBgimg"
        Me.tbbBgimg.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbbBgimg.ToolTipText = "Draw Background Images"
        '
        'tbbTopSep4
        '
        Me.tbbTopSep4.Name = "tbbTopSep4"
        Me.tbbTopSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbHelp
        '
        Me.tbbHelp.ImageIndex = 9
        Me.tbbHelp.Name = "tbbHelp"
        Me.tbbHelp.ToolTipText = "Display the HTML based help for "
        '
        'il_tbTop
        '
        Me.il_tbTop.ImageStream = CType(resources.GetObject("il_tbTop.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il_tbTop.TransparentColor = System.Drawing.Color.Transparent
        Me.il_tbTop.Images.SetKeyName(0, "")
        Me.il_tbTop.Images.SetKeyName(1, "")
        Me.il_tbTop.Images.SetKeyName(2, "")
        Me.il_tbTop.Images.SetKeyName(3, "")
        Me.il_tbTop.Images.SetKeyName(4, "")
        Me.il_tbTop.Images.SetKeyName(5, "")
        Me.il_tbTop.Images.SetKeyName(6, "")
        Me.il_tbTop.Images.SetKeyName(7, "")
        Me.il_tbTop.Images.SetKeyName(8, "")
        Me.il_tbTop.Images.SetKeyName(9, "")
        Me.il_tbTop.Images.SetKeyName(10, "")
        Me.il_tbTop.Images.SetKeyName(11, "")
        Me.il_tbTop.Images.SetKeyName(12, "Check.ico")
        '
        'pnlToolBox
        '
        Me.pnlToolBox.BackColor = System.Drawing.SystemColors.Control
        Me.pnlToolBox.Controls.Add(Me.pnlToolBoxToolBar)
        Me.pnlToolBox.Controls.Add(Me.pnlToolBoxLabel)
        Me.pnlToolBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlToolBox.Location = New System.Drawing.Point(0, 0)
        Me.pnlToolBox.Name = "pnlToolBox"
        Me.pnlToolBox.Size = New System.Drawing.Size(25, 59)
        Me.pnlToolBox.TabIndex = 5
        '
        'pnlToolBoxToolBar
        '
        Me.pnlToolBoxToolBar.BackColor = System.Drawing.SystemColors.Control
        Me.pnlToolBoxToolBar.Controls.Add(Me.tbTools)
        Me.pnlToolBoxToolBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlToolBoxToolBar.Location = New System.Drawing.Point(0, 16)
        Me.pnlToolBoxToolBar.Name = "pnlToolBoxToolBar"
        Me.pnlToolBoxToolBar.Size = New System.Drawing.Size(25, 43)
        Me.pnlToolBoxToolBar.TabIndex = 2
        '
        'tbTools
        '
        Me.tbTools.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbSelect, Me.tbbPan, Me.tbbLineElements, Me.tbbRectLineElements})
        Me.tbTools.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbTools.DropDownArrows = True
        Me.tbTools.ImageList = Me.il_tbTools
        Me.tbTools.Location = New System.Drawing.Point(0, 0)
        Me.tbTools.Name = "tbTools"
        Me.tbTools.ShowToolTips = True
        Me.tbTools.Size = New System.Drawing.Size(25, 94)
        Me.tbTools.TabIndex = 1
        '
        'tbbSelect
        '
        Me.tbbSelect.Name = "tbbSelect"
        Me.tbbSelect.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbbSelect.ToolTipText = "Select Tool"
        '
        'tbbPan
        '
        Me.tbbPan.Name = "tbbPan"
        Me.tbbPan.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbbPan.ToolTipText = "Pan Tool"
        '
        'tbbLineElements
        '
        Me.tbbLineElements.Name = "tbbLineElements"
        Me.tbbLineElements.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbRectLineElements
        '
        Me.tbbRectLineElements.Name = "tbbRectLineElements"
        Me.tbbRectLineElements.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'il_tbTools
        '
        Me.il_tbTools.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.il_tbTools.ImageSize = New System.Drawing.Size(16, 16)
        Me.il_tbTools.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlToolBoxLabel
        '
        Me.pnlToolBoxLabel.Controls.Add(Me.Label1)
        Me.pnlToolBoxLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlToolBoxLabel.Location = New System.Drawing.Point(0, 0)
        Me.pnlToolBoxLabel.Name = "pnlToolBoxLabel"
        Me.pnlToolBoxLabel.Size = New System.Drawing.Size(25, 16)
        Me.pnlToolBoxLabel.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Toolbox"
        '
        'pnlPalette
        '
        Me.pnlPalette.Controls.Add(Me.pbPalette)
        Me.pnlPalette.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPalette.Location = New System.Drawing.Point(0, 0)
        Me.pnlPalette.Name = "pnlPalette"
        Me.pnlPalette.Size = New System.Drawing.Size(454, 59)
        Me.pnlPalette.TabIndex = 4
        '
        'pbPalette
        '
        Me.pbPalette.BackColor = System.Drawing.Color.White
        Me.pbPalette.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbPalette.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbPalette.Location = New System.Drawing.Point(0, 0)
        Me.pbPalette.Name = "pbPalette"
        Me.pbPalette.Size = New System.Drawing.Size(454, 59)
        Me.pbPalette.TabIndex = 2
        Me.pbPalette.TabStop = False
        '
        'vscrPan
        '
        Me.vscrPan.Dock = System.Windows.Forms.DockStyle.Right
        Me.vscrPan.Location = New System.Drawing.Point(439, 0)
        Me.vscrPan.Minimum = -100
        Me.vscrPan.Name = "vscrPan"
        Me.vscrPan.Size = New System.Drawing.Size(15, 44)
        Me.vscrPan.TabIndex = 3
        '
        'hscrPan
        '
        Me.hscrPan.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.hscrPan.Location = New System.Drawing.Point(0, 44)
        Me.hscrPan.Minimum = -100
        Me.hscrPan.Name = "hscrPan"
        Me.hscrPan.Size = New System.Drawing.Size(454, 15)
        Me.hscrPan.TabIndex = 2
        '
        'TopMenus
        '
        Me.TopMenus.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuModelList, Me.mnu_backgnd, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNew, Me.mnuOpen, Me.mnuSave, Me.mnuSaveAs, Me.mnuSep, Me.mnuImport, Me.mnuExport, Me.mnuSep1, Me.mnuPrintLayout, Me.mnuPrintProperties, Me.mnuSep2, Me.mnuExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuNew
        '
        Me.mnuNew.Index = 0
        Me.mnuNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuNew.Text = "&New"
        '
        'mnuOpen
        '
        Me.mnuOpen.Index = 1
        Me.mnuOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOpen.Text = "&Open"
        '
        'mnuSave
        '
        Me.mnuSave.Index = 2
        Me.mnuSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnuSave.Text = "&Save"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Index = 3
        Me.mnuSaveAs.Shortcut = System.Windows.Forms.Shortcut.F12
        Me.mnuSaveAs.Text = "Save &As"
        '
        'mnuSep
        '
        Me.mnuSep.Index = 4
        Me.mnuSep.Text = "-"
        '
        'mnuImport
        '
        Me.mnuImport.Index = 5
        Me.mnuImport.Text = "&Import"
        '
        'mnuExport
        '
        Me.mnuExport.Index = 6
        Me.mnuExport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuExportLegacy, Me.mnuExportImage})
        Me.mnuExport.Text = "Ex&port"
        '
        'mnuExportLegacy
        '
        Me.mnuExportLegacy.Index = 0
        Me.mnuExportLegacy.Text = "Legacy File"
        '
        'mnuExportImage
        '
        Me.mnuExportImage.Index = 1
        Me.mnuExportImage.Text = "Image"
        '
        'mnuSep1
        '
        Me.mnuSep1.Index = 7
        Me.mnuSep1.Text = "-"
        '
        'mnuPrintLayout
        '
        Me.mnuPrintLayout.Index = 8
        Me.mnuPrintLayout.Text = "Print &Layout"
        '
        'mnuPrintProperties
        '
        Me.mnuPrintProperties.Index = 9
        Me.mnuPrintProperties.Text = "Print &Element Properties"
        '
        'mnuSep2
        '
        Me.mnuSep2.Index = 10
        Me.mnuSep2.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 11
        Me.mnuExit.Shortcut = System.Windows.Forms.Shortcut.CtrlQ
        Me.mnuExit.Text = "E&xit"
        '
        'mnuEdit
        '
        Me.mnuEdit.Index = 1
        Me.mnuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCut, Me.mnuCopy, Me.mnuPaste, Me.MenuItem3, Me.mnuUndo, Me.mnuRedo, Me.mnuChkPoint, Me.mnuRestoreChkPoint, Me.mnuSepEdit1, Me.mnuSelectAll, Me.mnuDelete, Me.mnuSepEdit2, Me.mnuSelectLikeCurrent})
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuCut
        '
        Me.mnuCut.Index = 0
        Me.mnuCut.Shortcut = System.Windows.Forms.Shortcut.CtrlX
        Me.mnuCut.Text = "Cut"
        '
        'mnuCopy
        '
        Me.mnuCopy.Index = 1
        Me.mnuCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.mnuCopy.Text = "Copy"
        '
        'mnuPaste
        '
        Me.mnuPaste.Index = 2
        Me.mnuPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        Me.mnuPaste.Text = "Paste"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 3
        Me.MenuItem3.Text = "-"
        '
        'mnuUndo
        '
        Me.mnuUndo.Index = 4
        Me.mnuUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        Me.mnuUndo.Text = "&Undo"
        '
        'mnuRedo
        '
        Me.mnuRedo.Index = 5
        Me.mnuRedo.Shortcut = System.Windows.Forms.Shortcut.CtrlY
        Me.mnuRedo.Text = "&Redo"
        '
        'mnuChkPoint
        '
        Me.mnuChkPoint.Index = 6
        Me.mnuChkPoint.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftZ
        Me.mnuChkPoint.Text = "&Checkpoint"
        '
        'mnuRestoreChkPoint
        '
        Me.mnuRestoreChkPoint.Index = 7
        Me.mnuRestoreChkPoint.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftY
        Me.mnuRestoreChkPoint.Text = "R&estore From Checkpoint"
        '
        'mnuSepEdit1
        '
        Me.mnuSepEdit1.Index = 8
        Me.mnuSepEdit1.Text = "-"
        '
        'mnuSelectAll
        '
        Me.mnuSelectAll.Index = 9
        Me.mnuSelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.mnuSelectAll.Text = "Select &All"
        '
        'mnuDelete
        '
        Me.mnuDelete.Index = 10
        Me.mnuDelete.Text = "&Delete"
        '
        'mnuSepEdit2
        '
        Me.mnuSepEdit2.Index = 11
        Me.mnuSepEdit2.Text = "-"
        '
        'mnuSelectLikeCurrent
        '
        Me.mnuSelectLikeCurrent.Index = 12
        Me.mnuSelectLikeCurrent.Text = "Select All Items &Like Selected"
        '
        'mnuView
        '
        Me.mnuView.Index = 2
        Me.mnuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuZoomIn, Me.mnuZoomOut, Me.mnuZoomNormal, Me.mnuSepView, Me.mnuRefresh, Me.mnuOptions})
        Me.mnuView.Text = "&View"
        '
        'mnuZoomIn
        '
        Me.mnuZoomIn.Index = 0
        Me.mnuZoomIn.Text = "Zoom &In"
        '
        'mnuZoomOut
        '
        Me.mnuZoomOut.Index = 1
        Me.mnuZoomOut.Text = "Zoom &Out"
        '
        'mnuZoomNormal
        '
        Me.mnuZoomNormal.Index = 2
        Me.mnuZoomNormal.Text = "Reset Zoom"
        '
        'mnuSepView
        '
        Me.mnuSepView.Index = 3
        Me.mnuSepView.Text = "-"
        '
        'mnuRefresh
        '
        Me.mnuRefresh.Index = 4
        Me.mnuRefresh.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.mnuRefresh.Text = "Refresh"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 5
        Me.mnuOptions.Text = "Options"
        '
        'mnuModelList
        '
        Me.mnuModelList.Index = 3
        Me.mnuModelList.Text = "&Run Model"
        '
        'mnu_backgnd
        '
        Me.mnu_backgnd.Index = 4
        Me.mnu_backgnd.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.munitem_manageimages})
        Me.mnu_backgnd.Text = "Background"
        '
        'munitem_manageimages
        '
        Me.munitem_manageimages.Index = 0
        Me.munitem_manageimages.Text = "Manage Background Images"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 5
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpContents, Me.mnuHelpSep, Me.mnuAbout})
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.Index = 0
        Me.mnuHelpContents.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.mnuHelpContents.Text = "Help Contents"
        '
        'mnuHelpSep
        '
        Me.mnuHelpSep.Index = 1
        Me.mnuHelpSep.Text = "-"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 2
        Me.mnuAbout.Shortcut = System.Windows.Forms.Shortcut.AltF1
        Me.mnuAbout.Text = "&About"
        '
        'csdSave
        '
        Me.csdSave.FileName = "doc1"
        '
        'cppdPreview
        '
        Me.cppdPreview.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.cppdPreview.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.cppdPreview.ClientSize = New System.Drawing.Size(400, 300)
        Me.cppdPreview.Enabled = True
        Me.cppdPreview.Icon = CType(resources.GetObject("cppdPreview.Icon"), System.Drawing.Icon)
        Me.cppdPreview.Name = "cppdPreview"
        Me.cppdPreview.Visible = False
        '
        'cpdPrint
        '
        Me.cpdPrint.AllowSelection = True
        '
        'pnlValidate
        '
        Me.pnlValidate.Controls.Add(Me.pnlValidateMain)
        Me.pnlValidate.Controls.Add(Me.pnlValidateTitle)
        Me.pnlValidate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlValidate.Location = New System.Drawing.Point(0, 0)
        Me.pnlValidate.Name = "pnlValidate"
        Me.pnlValidate.Size = New System.Drawing.Size(483, 25)
        Me.pnlValidate.TabIndex = 8
        Me.pnlValidate.Visible = False
        '
        'pnlValidateMain
        '
        Me.pnlValidateMain.Controls.Add(Me.lstValidate)
        Me.pnlValidateMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlValidateMain.Location = New System.Drawing.Point(0, 16)
        Me.pnlValidateMain.Name = "pnlValidateMain"
        Me.pnlValidateMain.Size = New System.Drawing.Size(483, 9)
        Me.pnlValidateMain.TabIndex = 1
        '
        'lstValidate
        '
        Me.lstValidate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstValidate.HorizontalScrollbar = True
        Me.lstValidate.Location = New System.Drawing.Point(0, 0)
        Me.lstValidate.Name = "lstValidate"
        Me.lstValidate.ScrollAlwaysVisible = True
        Me.lstValidate.Size = New System.Drawing.Size(483, 4)
        Me.lstValidate.TabIndex = 0
        '
        'pnlValidateTitle
        '
        Me.pnlValidateTitle.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.pnlValidateTitle.Controls.Add(Me.Label2)
        Me.pnlValidateTitle.Controls.Add(Me.cmdHideValidate)
        Me.pnlValidateTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlValidateTitle.Location = New System.Drawing.Point(0, 0)
        Me.pnlValidateTitle.Name = "pnlValidateTitle"
        Me.pnlValidateTitle.Size = New System.Drawing.Size(483, 16)
        Me.pnlValidateTitle.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(467, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Validation Output"
        '
        'cmdHideValidate
        '
        Me.cmdHideValidate.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdHideValidate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHideValidate.Location = New System.Drawing.Point(467, 0)
        Me.cmdHideValidate.Name = "cmdHideValidate"
        Me.cmdHideValidate.Size = New System.Drawing.Size(16, 16)
        Me.cmdHideValidate.TabIndex = 0
        Me.cmdHideValidate.Text = "X"
        '
        'spnlMain
        '
        Me.spnlMain.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.spnlMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spnlMain.BackColor = System.Drawing.SystemColors.ControlDark
        Me.spnlMain.Location = New System.Drawing.Point(0, 25)
        Me.spnlMain.Name = "spnlMain"
        '
        'spnlMain.Panel1
        '
        Me.spnlMain.Panel1.Controls.Add(Me.pgProperties)
        '
        'spnlMain.Panel2
        '
        Me.spnlMain.Panel2.Controls.Add(Me.spnlValidate)
        Me.spnlMain.Size = New System.Drawing.Size(688, 88)
        Me.spnlMain.SplitterDistance = 201
        Me.spnlMain.TabIndex = 11
        '
        'spnlValidate
        '
        Me.spnlValidate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spnlValidate.Location = New System.Drawing.Point(0, 0)
        Me.spnlValidate.Name = "spnlValidate"
        Me.spnlValidate.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spnlValidate.Panel1
        '
        Me.spnlValidate.Panel1.Controls.Add(Me.spnlToolbox)
        '
        'spnlValidate.Panel2
        '
        Me.spnlValidate.Panel2.Controls.Add(Me.pnlValidate)
        Me.spnlValidate.Size = New System.Drawing.Size(483, 88)
        Me.spnlValidate.SplitterDistance = 59
        Me.spnlValidate.TabIndex = 0
        '
        'spnlToolbox
        '
        Me.spnlToolbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spnlToolbox.Location = New System.Drawing.Point(0, 0)
        Me.spnlToolbox.Name = "spnlToolbox"
        '
        'spnlToolbox.Panel1
        '
        Me.spnlToolbox.Panel1.Controls.Add(Me.vscrPan)
        Me.spnlToolbox.Panel1.Controls.Add(Me.hscrPan)
        Me.spnlToolbox.Panel1.Controls.Add(Me.pnlPalette)
        '
        'spnlToolbox.Panel2
        '
        Me.spnlToolbox.Panel2.Controls.Add(Me.pnlToolBox)
        Me.spnlToolbox.Size = New System.Drawing.Size(483, 59)
        Me.spnlToolbox.SplitterDistance = 454
        Me.spnlToolbox.TabIndex = 0
        '
        'pgProperties
        '
        Me.pgProperties.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pgProperties.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pgProperties.DescriptionHeight = 53
        Me.pgProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgProperties.LabelWidth = 75
        Me.pgProperties.Location = New System.Drawing.Point(0, 0)
        Me.pgProperties.MinimumSize = New System.Drawing.Size(115, 85)
        Me.pgProperties.Name = "pgProperties"
        Me.pgProperties.selectedItem = Nothing
        Me.pgProperties.selectedItems = Nothing
        Me.pgProperties.selectedSorterName = "Alphabetic"
        Me.pgProperties.Size = New System.Drawing.Size(201, 88)
        Me.pgProperties.TabIndex = 0
        '
        'frmVIS
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(688, 137)
        Me.Controls.Add(Me.spnlMain)
        Me.Controls.Add(Me.tbTop)
        Me.Controls.Add(Me.sbMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me.TopMenus
        Me.Name = "frmVIS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        CType(Me.pnMainStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlToolBox.ResumeLayout(False)
        Me.pnlToolBoxToolBar.ResumeLayout(False)
        Me.pnlToolBoxToolBar.PerformLayout()
        Me.pnlToolBoxLabel.ResumeLayout(False)
        Me.pnlPalette.ResumeLayout(False)
        CType(Me.pbPalette, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlValidate.ResumeLayout(False)
        Me.pnlValidateMain.ResumeLayout(False)
        Me.pnlValidateTitle.ResumeLayout(False)
        Me.spnlMain.Panel1.ResumeLayout(False)
        Me.spnlMain.Panel2.ResumeLayout(False)
        Me.spnlMain.ResumeLayout(False)
        Me.spnlValidate.Panel1.ResumeLayout(False)
        Me.spnlValidate.Panel2.ResumeLayout(False)
        Me.spnlValidate.ResumeLayout(False)
        Me.spnlToolbox.Panel1.ResumeLayout(False)
        Me.spnlToolbox.Panel2.ResumeLayout(False)
        Me.spnlToolbox.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
