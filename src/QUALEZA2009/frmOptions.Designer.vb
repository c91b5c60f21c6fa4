<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
    Friend WithEvents chkArrows As System.Windows.Forms.CheckBox
    Friend WithEvents chkLabels As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkArrows = New System.Windows.Forms.CheckBox
        Me.chkLabels = New System.Windows.Forms.CheckBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'chkArrows
        '
        Me.chkArrows.Location = New System.Drawing.Point(8, 8)
        Me.chkArrows.Name = "chkArrows"
        Me.chkArrows.Size = New System.Drawing.Size(144, 24)
        Me.chkArrows.TabIndex = 0
        Me.chkArrows.Text = "Draw Direction &Arrows"
        '
        'chkLabels
        '
        Me.chkLabels.Location = New System.Drawing.Point(152, 8)
        Me.chkLabels.Name = "chkLabels"
        Me.chkLabels.Size = New System.Drawing.Size(144, 24)
        Me.chkLabels.TabIndex = 1
        Me.chkLabels.Text = "Draw Element &Labels"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(64, 40)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(144, 40)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'frmOptions
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(306, 72)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkLabels)
        Me.Controls.Add(Me.chkArrows)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmOptions"
        Me.Text = "QualeZa 2009 Options"
        Me.ResumeLayout(False)

    End Sub

End Class
