Imports System.Windows.Forms
Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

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

    Friend WithEvents lstModules As System.Windows.Forms.ListBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents txtAbout As System.Windows.Forms.TextBox
    Friend WithEvents pnlModuleList As System.Windows.Forms.Panel
    Friend WithEvents pnlCloseButton As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents pnlTitleAndVersion As System.Windows.Forms.Panel
    Friend WithEvents pnlModuleInfo As System.Windows.Forms.Panel
    Friend WithEvents pnlAboutModule As System.Windows.Forms.Panel
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents splListAndInfo As System.Windows.Forms.Splitter

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdClose = New System.Windows.Forms.Button
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lstModules = New System.Windows.Forms.ListBox
        Me.lblVersion = New System.Windows.Forms.Label
        Me.txtAbout = New System.Windows.Forms.TextBox
        Me.pnlModuleList = New System.Windows.Forms.Panel
        Me.pnlCloseButton = New System.Windows.Forms.Panel
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.pnlModuleInfo = New System.Windows.Forms.Panel
        Me.pnlAboutModule = New System.Windows.Forms.Panel
        Me.pnlTitleAndVersion = New System.Windows.Forms.Panel
        Me.splListAndInfo = New System.Windows.Forms.Splitter
        Me.pnlModuleList.SuspendLayout()
        Me.pnlCloseButton.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.pnlModuleInfo.SuspendLayout()
        Me.pnlAboutModule.SuspendLayout()
        Me.pnlTitleAndVersion.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdClose.Location = New System.Drawing.Point(277, 8)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(79, 23)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Close"
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(312, 40)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Text = "TitleTitleTitleTitleTitleTitleTitleTitleTitleTitleTitleTitleTitleTitleTitle"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lstModules
        '
        Me.lstModules.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstModules.HorizontalScrollbar = True
        Me.lstModules.IntegralHeight = False
        Me.lstModules.Location = New System.Drawing.Point(0, 0)
        Me.lstModules.Name = "lstModules"
        Me.lstModules.Size = New System.Drawing.Size(312, 222)
        Me.lstModules.TabIndex = 5
        '
        'lblVersion
        '
        Me.lblVersion.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblVersion.Location = New System.Drawing.Point(0, 40)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(312, 16)
        Me.lblVersion.TabIndex = 6
        Me.lblVersion.Text = "Version"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtAbout
        '
        Me.txtAbout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAbout.Location = New System.Drawing.Point(0, 0)
        Me.txtAbout.Multiline = True
        Me.txtAbout.Name = "txtAbout"
        Me.txtAbout.ReadOnly = True
        Me.txtAbout.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAbout.Size = New System.Drawing.Size(312, 166)
        Me.txtAbout.TabIndex = 7
        Me.txtAbout.Text = ""
        '
        'pnlModuleList
        '
        Me.pnlModuleList.Controls.Add(Me.lstModules)
        Me.pnlModuleList.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlModuleList.Location = New System.Drawing.Point(0, 0)
        Me.pnlModuleList.Name = "pnlModuleList"
        Me.pnlModuleList.Size = New System.Drawing.Size(312, 222)
        Me.pnlModuleList.TabIndex = 8
        '
        'pnlCloseButton
        '
        Me.pnlCloseButton.Controls.Add(Me.cmdClose)
        Me.pnlCloseButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlCloseButton.Location = New System.Drawing.Point(0, 222)
        Me.pnlCloseButton.Name = "pnlCloseButton"
        Me.pnlCloseButton.Size = New System.Drawing.Size(632, 32)
        Me.pnlCloseButton.TabIndex = 9
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.pnlModuleInfo)
        Me.pnlMain.Controls.Add(Me.splListAndInfo)
        Me.pnlMain.Controls.Add(Me.pnlModuleList)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(632, 222)
        Me.pnlMain.TabIndex = 10
        '
        'pnlModuleInfo
        '
        Me.pnlModuleInfo.Controls.Add(Me.pnlAboutModule)
        Me.pnlModuleInfo.Controls.Add(Me.pnlTitleAndVersion)
        Me.pnlModuleInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlModuleInfo.Location = New System.Drawing.Point(320, 0)
        Me.pnlModuleInfo.Name = "pnlModuleInfo"
        Me.pnlModuleInfo.Size = New System.Drawing.Size(312, 222)
        Me.pnlModuleInfo.TabIndex = 10
        '
        'pnlAboutModule
        '
        Me.pnlAboutModule.Controls.Add(Me.txtAbout)
        Me.pnlAboutModule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAboutModule.Location = New System.Drawing.Point(0, 56)
        Me.pnlAboutModule.Name = "pnlAboutModule"
        Me.pnlAboutModule.Size = New System.Drawing.Size(312, 166)
        Me.pnlAboutModule.TabIndex = 10
        '
        'pnlTitleAndVersion
        '
        Me.pnlTitleAndVersion.Controls.Add(Me.lblTitle)
        Me.pnlTitleAndVersion.Controls.Add(Me.lblVersion)
        Me.pnlTitleAndVersion.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTitleAndVersion.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitleAndVersion.Name = "pnlTitleAndVersion"
        Me.pnlTitleAndVersion.Size = New System.Drawing.Size(312, 56)
        Me.pnlTitleAndVersion.TabIndex = 9
        '
        'splListAndInfo
        '
        Me.splListAndInfo.Location = New System.Drawing.Point(312, 0)
        Me.splListAndInfo.Name = "splListAndInfo"
        Me.splListAndInfo.Size = New System.Drawing.Size(8, 222)
        Me.splListAndInfo.TabIndex = 11
        Me.splListAndInfo.TabStop = False
        '
        'frmAbout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(632, 254)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlCloseButton)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.Text = "About the QualeZa 2009 and Loaded Modules"
        Me.pnlModuleList.ResumeLayout(False)
        Me.pnlCloseButton.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.pnlModuleInfo.ResumeLayout(False)
        Me.pnlAboutModule.ResumeLayout(False)
        Me.pnlTitleAndVersion.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
