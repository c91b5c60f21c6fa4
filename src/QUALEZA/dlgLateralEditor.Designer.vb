<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgLateralEditor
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.pbViewer = New System.Windows.Forms.PictureBox
        Me.rdoMainLine = New System.Windows.Forms.RadioButton
        Me.rdoLatLine = New System.Windows.Forms.RadioButton
        Me.numAngle = New System.Windows.Forms.NumericUpDown
        Me.lblAngle = New System.Windows.Forms.Label
        Me.lblBLHeader = New System.Windows.Forms.Label
        Me.lblBL = New System.Windows.Forms.Label
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.pbViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numAngle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(78, 269)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 3
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 4
        Me.Cancel_Button.Text = "Cancel"
        '
        'pbViewer
        '
        Me.pbViewer.BackColor = System.Drawing.Color.White
        Me.pbViewer.Location = New System.Drawing.Point(11, 8)
        Me.pbViewer.Name = "pbViewer"
        Me.pbViewer.Size = New System.Drawing.Size(213, 171)
        Me.pbViewer.TabIndex = 1
        Me.pbViewer.TabStop = False
        '
        'rdoMainLine
        '
        Me.rdoMainLine.AutoSize = True
        Me.rdoMainLine.Checked = True
        Me.rdoMainLine.Location = New System.Drawing.Point(13, 193)
        Me.rdoMainLine.Name = "rdoMainLine"
        Me.rdoMainLine.Size = New System.Drawing.Size(71, 17)
        Me.rdoMainLine.TabIndex = 1
        Me.rdoMainLine.TabStop = True
        Me.rdoMainLine.Text = "Main Line"
        Me.rdoMainLine.UseVisualStyleBackColor = True
        '
        'rdoLatLine
        '
        Me.rdoLatLine.AutoSize = True
        Me.rdoLatLine.Location = New System.Drawing.Point(13, 216)
        Me.rdoLatLine.Name = "rdoLatLine"
        Me.rdoLatLine.Size = New System.Drawing.Size(80, 17)
        Me.rdoLatLine.TabIndex = 2
        Me.rdoLatLine.TabStop = True
        Me.rdoLatLine.Text = "Lateral Line"
        Me.rdoLatLine.UseVisualStyleBackColor = True
        '
        'numAngle
        '
        Me.numAngle.Location = New System.Drawing.Point(117, 213)
        Me.numAngle.Maximum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.numAngle.Name = "numAngle"
        Me.numAngle.Size = New System.Drawing.Size(107, 20)
        Me.numAngle.TabIndex = 0
        Me.numAngle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblAngle
        '
        Me.lblAngle.AutoSize = True
        Me.lblAngle.Location = New System.Drawing.Point(138, 193)
        Me.lblAngle.Name = "lblAngle"
        Me.lblAngle.Size = New System.Drawing.Size(83, 13)
        Me.lblAngle.TabIndex = 5
        Me.lblAngle.Text = "Angle (Degrees)"
        '
        'lblBLHeader
        '
        Me.lblBLHeader.AutoSize = True
        Me.lblBLHeader.Location = New System.Drawing.Point(12, 244)
        Me.lblBLHeader.Name = "lblBLHeader"
        Me.lblBLHeader.Size = New System.Drawing.Size(121, 13)
        Me.lblBLHeader.TabIndex = 6
        Me.lblBLHeader.Text = "Lateral Loss Coefficent: "
        '
        'lblBL
        '
        Me.lblBL.AutoSize = True
        Me.lblBL.Location = New System.Drawing.Point(132, 244)
        Me.lblBL.Name = "lblBL"
        Me.lblBL.Size = New System.Drawing.Size(0, 13)
        Me.lblBL.TabIndex = 7
        '
        'dlgLateralEditor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(236, 310)
        Me.Controls.Add(Me.lblBL)
        Me.Controls.Add(Me.lblBLHeader)
        Me.Controls.Add(Me.lblAngle)
        Me.Controls.Add(Me.numAngle)
        Me.Controls.Add(Me.rdoLatLine)
        Me.Controls.Add(Me.rdoMainLine)
        Me.Controls.Add(Me.pbViewer)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgLateralEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Lateral Losses Editor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.pbViewer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numAngle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents pbViewer As System.Windows.Forms.PictureBox
    Friend WithEvents rdoMainLine As System.Windows.Forms.RadioButton
    Friend WithEvents rdoLatLine As System.Windows.Forms.RadioButton
    Friend WithEvents numAngle As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAngle As System.Windows.Forms.Label
    Friend WithEvents lblBLHeader As System.Windows.Forms.Label
    Friend WithEvents lblBL As System.Windows.Forms.Label

End Class
