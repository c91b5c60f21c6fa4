<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgValidatorResults
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.txtPrompt = New System.Windows.Forms.TextBox()
        Me.cpnlErrors = New CollapsablePanel.CollapsablePanel()
        Me.lstErrors = New System.Windows.Forms.ListBox()
        Me.cpnlErrors.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(345, 217)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'txtPrompt
        '
        Me.txtPrompt.BackColor = System.Drawing.SystemColors.Control
        Me.txtPrompt.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPrompt.Location = New System.Drawing.Point(14, 11)
        Me.txtPrompt.Multiline = True
        Me.txtPrompt.Name = "txtPrompt"
        Me.txtPrompt.ReadOnly = True
        Me.txtPrompt.Size = New System.Drawing.Size(397, 71)
        Me.txtPrompt.TabIndex = 2
        '
        'cpnlErrors
        '
        Me.cpnlErrors.BackColor = System.Drawing.SystemColors.Control
        Me.cpnlErrors.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.cpnlErrors.CollapsedHeight = CType(25, UInteger)
        Me.cpnlErrors.Controls.Add(Me.lstErrors)
        Me.cpnlErrors.Expanded = True
        Me.cpnlErrors.ExpandedHeight = CType(120, UInteger)
        Me.cpnlErrors.Location = New System.Drawing.Point(12, 91)
        Me.cpnlErrors.Name = "cpnlErrors"
        Me.cpnlErrors.ResizeParent = True
        Me.cpnlErrors.Size = New System.Drawing.Size(400, 120)
        Me.cpnlErrors.TabIndex = 1
        Me.cpnlErrors.Text = "Validation Errors"
        '
        'lstErrors
        '
        Me.lstErrors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstErrors.FormattingEnabled = True
        Me.lstErrors.HorizontalScrollbar = True
        Me.lstErrors.Location = New System.Drawing.Point(6, 33)
        Me.lstErrors.Name = "lstErrors"
        Me.lstErrors.Size = New System.Drawing.Size(379, 69)
        Me.lstErrors.TabIndex = 1
        '
        'dlgValidatorResults
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 250)
        Me.Controls.Add(Me.txtPrompt)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.cpnlErrors)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgValidatorResults"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Validation Errors"
        Me.cpnlErrors.ResumeLayout(False)
        Me.cpnlErrors.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents cpnlErrors As CollapsablePanel.CollapsablePanel
    Friend WithEvents lstErrors As System.Windows.Forms.ListBox
    Friend WithEvents txtPrompt As System.Windows.Forms.TextBox

End Class
