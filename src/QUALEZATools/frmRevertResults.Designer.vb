<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRevertResults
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRevertResults))
        Me.chkFlows = New System.Windows.Forms.CheckBox
        Me.chkSizer = New System.Windows.Forms.CheckBox
        Me.lblPrompt = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblFlows = New System.Windows.Forms.Label
        Me.lblSizer = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'chkFlows
        '
        Me.chkFlows.AutoSize = True
        Me.chkFlows.Location = New System.Drawing.Point(12, 28)
        Me.chkFlows.Name = "chkFlows"
        Me.chkFlows.Size = New System.Drawing.Size(15, 14)
        Me.chkFlows.TabIndex = 0
        Me.chkFlows.UseVisualStyleBackColor = True
        '
        'chkSizer
        '
        Me.chkSizer.AutoSize = True
        Me.chkSizer.Location = New System.Drawing.Point(12, 70)
        Me.chkSizer.Name = "chkSizer"
        Me.chkSizer.Size = New System.Drawing.Size(15, 14)
        Me.chkSizer.TabIndex = 1
        Me.chkSizer.UseVisualStyleBackColor = True
        '
        'lblPrompt
        '
        Me.lblPrompt.AutoSize = True
        Me.lblPrompt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrompt.Location = New System.Drawing.Point(9, 9)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(161, 16)
        Me.lblPrompt.TabIndex = 4
        Me.lblPrompt.Text = "Select results to undo:"
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(12, 108)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(232, 108)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblFlows
        '
        Me.lblFlows.Location = New System.Drawing.Point(33, 28)
        Me.lblFlows.Name = "lblFlows"
        Me.lblFlows.Size = New System.Drawing.Size(284, 35)
        Me.lblFlows.TabIndex = 5
        Me.lblFlows.Text = "Flows: Force QUALEZA to recalculate flows for the next model run."
        Me.ttHelp.SetToolTip(Me.lblFlows, "Flows: Force QUALEZA to recalculate flows for the next model run.")
        '
        'lblSizer
        '
        Me.lblSizer.Location = New System.Drawing.Point(33, 70)
        Me.lblSizer.Name = "lblSizer"
        Me.lblSizer.Size = New System.Drawing.Size(284, 35)
        Me.lblSizer.TabIndex = 6
        Me.lblSizer.Text = "Rise and span: Force QUALEZA to recalculate pipe sizes for the next model run."
        Me.ttHelp.SetToolTip(Me.lblSizer, "Rise and span: Force QUALEZA to recalculate pipe sizes for the next model run.")
        '
        'frmRevertResults
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(319, 143)
        Me.Controls.Add(Me.lblSizer)
        Me.Controls.Add(Me.lblFlows)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.lblPrompt)
        Me.Controls.Add(Me.chkSizer)
        Me.Controls.Add(Me.chkFlows)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(325, 175)
        Me.MinimumSize = New System.Drawing.Size(325, 175)
        Me.Name = "frmRevertResults"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select results to invalidate:"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkFlows As System.Windows.Forms.CheckBox
    Friend WithEvents chkSizer As System.Windows.Forms.CheckBox
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ttHelp As System.Windows.Forms.ToolTip
    Friend WithEvents lblFlows As System.Windows.Forms.Label
    Friend WithEvents lblSizer As System.Windows.Forms.Label
End Class
