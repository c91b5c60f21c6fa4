Imports System.Windows.Forms
Partial Class frmModelStatus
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

    Friend WithEvents pbState As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStage As System.Windows.Forms.Label
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents BlinkingLED As System.Windows.Forms.ImageList
    Friend WithEvents pnlIndicators As System.Windows.Forms.Panel
    Friend WithEvents lblMAI As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmModelStatus))
        Me.lblStage = New System.Windows.Forms.Label
        Me.lblMessage = New System.Windows.Forms.Label
        Me.pbState = New System.Windows.Forms.ProgressBar
        Me.BlinkingLED = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlIndicators = New System.Windows.Forms.Panel
        Me.lblMAI = New System.Windows.Forms.Label
        Me.pnlIndicators.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblStage
        '
        Me.lblStage.Location = New System.Drawing.Point(0, 8)
        Me.lblStage.Name = "lblStage"
        Me.lblStage.Size = New System.Drawing.Size(392, 16)
        Me.lblStage.TabIndex = 0
        Me.lblStage.Text = "Prerun Setup"
        Me.lblStage.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(0, 32)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(392, 16)
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "Preparing to Run Model"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pbState
        '
        Me.pbState.Location = New System.Drawing.Point(8, 56)
        Me.pbState.Name = "pbState"
        Me.pbState.Size = New System.Drawing.Size(376, 16)
        Me.pbState.TabIndex = 2
        '
        'BlinkingLED
        '
        Me.BlinkingLED.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.BlinkingLED.ImageSize = New System.Drawing.Size(16, 16)
        Me.BlinkingLED.ImageStream = CType(resources.GetObject("BlinkingLED.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.BlinkingLED.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlIndicators
        '
        Me.pnlIndicators.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMAI})
        Me.pnlIndicators.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlIndicators.Location = New System.Drawing.Point(0, 80)
        Me.pnlIndicators.Name = "pnlIndicators"
        Me.pnlIndicators.Size = New System.Drawing.Size(394, 24)
        Me.pnlIndicators.TabIndex = 3
        '
        'lblMAI
        '
        Me.lblMAI.Location = New System.Drawing.Point(8, 0)
        Me.lblMAI.Name = "lblMAI"
        Me.lblMAI.Size = New System.Drawing.Size(128, 16)
        Me.lblMAI.TabIndex = 0
        Me.lblMAI.Text = "Model Activity Indicator"
        '
        'frmModelStatus
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(394, 104)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlIndicators, Me.pbState, Me.lblMessage, Me.lblStage})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmModelStatus"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Model Status"
        Me.pnlIndicators.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
