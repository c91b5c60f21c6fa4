<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmElevations2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pbViewport As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmElevations2))
        Me.pbViewport = New System.Windows.Forms.PictureBox
        Me.cmnuEditElev = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.mnuMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuEdit = New System.Windows.Forms.MenuItem
        Me.mnuPrint = New System.Windows.Forms.MenuItem
        Me.mnuExport = New System.Windows.Forms.MenuItem
        Me.mnuSpacer = New System.Windows.Forms.MenuItem
        Me.mnuClose = New System.Windows.Forms.MenuItem
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.mnuTools = New System.Windows.Forms.MenuItem
        Me.mnuRedraw = New System.Windows.Forms.MenuItem
        Me.mnuRecalc = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.pnlControls = New System.Windows.Forms.Panel
        Me.btnEdit = New System.Windows.Forms.Button
        Me.lstProfiles = New System.Windows.Forms.ListBox
        Me.btnNew = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.lblProfile = New System.Windows.Forms.Label
        Me.pnlViewport = New System.Windows.Forms.Panel
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.dlgPrint = New System.Windows.Forms.PrintDialog
        Me.pdProfile = New System.Drawing.Printing.PrintDocument
        CType(Me.pbViewport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlControls.SuspendLayout()
        Me.pnlViewport.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbViewport
        '
        Me.pbViewport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbViewport.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbViewport.Location = New System.Drawing.Point(0, 0)
        Me.pbViewport.Name = "pbViewport"
        Me.pbViewport.Size = New System.Drawing.Size(560, 488)
        Me.pbViewport.TabIndex = 3
        Me.pbViewport.TabStop = False
        Me.ttHelp.SetToolTip(Me.pbViewport, "Shows the profile, if valid")
        '
        'cmnuEditElev
        '
        Me.cmnuEditElev.Name = "cmnuEditElev"
        Me.cmnuEditElev.Size = New System.Drawing.Size(61, 4)
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(3, 477)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "Close and Save"
        Me.ttHelp.SetToolTip(Me.btnOK, "Closes the GUIand saves changes")
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(122, 477)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Cancel"
        Me.ttHelp.SetToolTip(Me.btnCancel, "Closes the GUI without saving changes")
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEdit, Me.mnuTools, Me.mnuHelp})
        '
        'mnuEdit
        '
        Me.mnuEdit.Index = 0
        Me.mnuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPrint, Me.mnuExport, Me.mnuSpacer, Me.mnuClose, Me.mnuCancel})
        Me.mnuEdit.Text = "Edit"
        '
        'mnuPrint
        '
        Me.mnuPrint.Index = 0
        Me.mnuPrint.Text = "Print"
        '
        'mnuExport
        '
        Me.mnuExport.Index = 1
        Me.mnuExport.Text = "Export Picture"
        '
        'mnuSpacer
        '
        Me.mnuSpacer.Index = 2
        Me.mnuSpacer.Text = "--"
        '
        'mnuClose
        '
        Me.mnuClose.Index = 3
        Me.mnuClose.Text = "Close and Save"
        '
        'mnuCancel
        '
        Me.mnuCancel.Index = 4
        Me.mnuCancel.Text = "Close and Cancel"
        '
        'mnuTools
        '
        Me.mnuTools.Index = 1
        Me.mnuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRedraw, Me.mnuRecalc})
        Me.mnuTools.Text = "Tools"
        '
        'mnuRedraw
        '
        Me.mnuRedraw.Index = 0
        Me.mnuRedraw.Text = "Redraw"
        '
        'mnuRecalc
        '
        Me.mnuRecalc.Index = 1
        Me.mnuRecalc.Text = "Recalculate"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 2
        Me.mnuHelp.Text = "Help"
        '
        'pnlControls
        '
        Me.pnlControls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlControls.Controls.Add(Me.btnEdit)
        Me.pnlControls.Controls.Add(Me.lstProfiles)
        Me.pnlControls.Controls.Add(Me.btnNew)
        Me.pnlControls.Controls.Add(Me.btnRemove)
        Me.pnlControls.Controls.Add(Me.lblProfile)
        Me.pnlControls.Controls.Add(Me.btnCancel)
        Me.pnlControls.Controls.Add(Me.btnOK)
        Me.pnlControls.Location = New System.Drawing.Point(562, 8)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(223, 504)
        Me.pnlControls.TabIndex = 22
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.Location = New System.Drawing.Point(163, 60)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(57, 23)
        Me.btnEdit.TabIndex = 17
        Me.btnEdit.Text = "Edit..."
        Me.ttHelp.SetToolTip(Me.btnEdit, "Draws the current profile")
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'lstProfiles
        '
        Me.lstProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProfiles.FormattingEnabled = True
        Me.lstProfiles.Location = New System.Drawing.Point(3, 31)
        Me.lstProfiles.Name = "lstProfiles"
        Me.lstProfiles.Size = New System.Drawing.Size(156, 433)
        Me.lstProfiles.TabIndex = 16
        '
        'btnNew
        '
        Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNew.Location = New System.Drawing.Point(163, 31)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(57, 23)
        Me.btnNew.TabIndex = 15
        Me.btnNew.Text = "New..."
        Me.ttHelp.SetToolTip(Me.btnNew, "Draws the current profile")
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemove.Location = New System.Drawing.Point(163, 89)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(55, 23)
        Me.btnRemove.TabIndex = 14
        Me.btnRemove.Text = "Remove"
        Me.ttHelp.SetToolTip(Me.btnRemove, "Removes the current profile")
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'lblProfile
        '
        Me.lblProfile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProfile.Location = New System.Drawing.Point(5, 12)
        Me.lblProfile.Name = "lblProfile"
        Me.lblProfile.Size = New System.Drawing.Size(102, 16)
        Me.lblProfile.TabIndex = 12
        Me.lblProfile.Text = "Available Profiles"
        '
        'pnlViewport
        '
        Me.pnlViewport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlViewport.Controls.Add(Me.pbViewport)
        Me.pnlViewport.Location = New System.Drawing.Point(1, 8)
        Me.pnlViewport.Name = "pnlViewport"
        Me.pnlViewport.Size = New System.Drawing.Size(560, 504)
        Me.pnlViewport.TabIndex = 24
        '
        'dlgPrint
        '
        Me.dlgPrint.AllowSelection = True
        Me.dlgPrint.UseEXDialog = True
        '
        'pdProfile
        '
        Me.pdProfile.OriginAtMargins = True
        '
        'frmElevations2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(792, 524)
        Me.Controls.Add(Me.pnlViewport)
        Me.Controls.Add(Me.pnlControls)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mnuMain
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "frmElevations2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Profile Viewer"
        CType(Me.pbViewport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlControls.ResumeLayout(False)
        Me.pnlViewport.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSpacer As System.Windows.Forms.MenuItem
    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents pnlViewport As System.Windows.Forms.Panel
    Friend WithEvents cmnuEditElev As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ttHelp As System.Windows.Forms.ToolTip
    Friend WithEvents mnuClose As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRedraw As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRecalc As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents lblProfile As System.Windows.Forms.Label
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents mnuPrint As System.Windows.Forms.MenuItem
    Friend WithEvents dlgPrint As System.Windows.Forms.PrintDialog
    Friend WithEvents pdProfile As System.Drawing.Printing.PrintDocument
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents lstProfiles As System.Windows.Forms.ListBox
    Friend WithEvents btnNew As System.Windows.Forms.Button
End Class
