<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgVelEditor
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
        Me.lstSurfTypes = New System.Windows.Forms.ListBox
        Me.lblSurfType = New System.Windows.Forms.Label
        Me.numCoeff = New System.Windows.Forms.NumericUpDown
        Me.lblCoeff = New System.Windows.Forms.Label
        Me.lblSlope = New System.Windows.Forms.Label
        Me.numSlope = New System.Windows.Forms.NumericUpDown
        Me.lblVelocity = New System.Windows.Forms.Label
        Me.numVel = New System.Windows.Forms.NumericUpDown
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.numCoeff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSlope, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numVel, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(111, 277)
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
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'lstSurfTypes
        '
        Me.lstSurfTypes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSurfTypes.FormattingEnabled = True
        Me.lstSurfTypes.Items.AddRange(New Object() {"Heavy Meadow (2.5)", "Tillage/Field (5)", "Short Pasture and Lawns (7)", "Nearly Bare Ground (10)", "Grassed Waterway (15)", "Paved Areas and Shallow Paved Swales (20)", "Custom"})
        Me.lstSurfTypes.Location = New System.Drawing.Point(15, 30)
        Me.lstSurfTypes.Name = "lstSurfTypes"
        Me.lstSurfTypes.Size = New System.Drawing.Size(242, 147)
        Me.lstSurfTypes.TabIndex = 1
        '
        'lblSurfType
        '
        Me.lblSurfType.AutoSize = True
        Me.lblSurfType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSurfType.Location = New System.Drawing.Point(12, 14)
        Me.lblSurfType.Name = "lblSurfType"
        Me.lblSurfType.Size = New System.Drawing.Size(83, 13)
        Me.lblSurfType.TabIndex = 2
        Me.lblSurfType.Text = "Surface Type"
        '
        'numCoeff
        '
        Me.numCoeff.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numCoeff.DecimalPlaces = 1
        Me.numCoeff.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCoeff.Location = New System.Drawing.Point(187, 183)
        Me.numCoeff.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numCoeff.Name = "numCoeff"
        Me.numCoeff.Size = New System.Drawing.Size(67, 20)
        Me.numCoeff.TabIndex = 3
        Me.numCoeff.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCoeff
        '
        Me.lblCoeff.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCoeff.AutoSize = True
        Me.lblCoeff.Location = New System.Drawing.Point(55, 185)
        Me.lblCoeff.Name = "lblCoeff"
        Me.lblCoeff.Size = New System.Drawing.Size(126, 13)
        Me.lblCoeff.TabIndex = 4
        Me.lblCoeff.Text = "Conveyance Coefficient: "
        Me.lblCoeff.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSlope
        '
        Me.lblSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSlope.AutoSize = True
        Me.lblSlope.Location = New System.Drawing.Point(78, 211)
        Me.lblSlope.Name = "lblSlope"
        Me.lblSlope.Size = New System.Drawing.Size(89, 13)
        Me.lblSlope.TabIndex = 6
        Me.lblSlope.Text = "Gutter Slope (%): "
        Me.lblSlope.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numSlope
        '
        Me.numSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numSlope.DecimalPlaces = 1
        Me.numSlope.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numSlope.Location = New System.Drawing.Point(187, 209)
        Me.numSlope.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numSlope.Name = "numSlope"
        Me.numSlope.Size = New System.Drawing.Size(67, 20)
        Me.numSlope.TabIndex = 5
        Me.numSlope.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblVelocity
        '
        Me.lblVelocity.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVelocity.AutoSize = True
        Me.lblVelocity.Location = New System.Drawing.Point(62, 237)
        Me.lblVelocity.Name = "lblVelocity"
        Me.lblVelocity.Size = New System.Drawing.Size(105, 13)
        Me.lblVelocity.TabIndex = 8
        Me.lblVelocity.Text = "Gutter Velocity (fps): "
        Me.lblVelocity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numVel
        '
        Me.numVel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numVel.DecimalPlaces = 1
        Me.numVel.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numVel.Location = New System.Drawing.Point(187, 235)
        Me.numVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numVel.Name = "numVel"
        Me.numVel.ReadOnly = True
        Me.numVel.Size = New System.Drawing.Size(67, 20)
        Me.numVel.TabIndex = 7
        Me.numVel.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dlgVelEditor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(269, 318)
        Me.Controls.Add(Me.lblVelocity)
        Me.Controls.Add(Me.numVel)
        Me.Controls.Add(Me.lblSlope)
        Me.Controls.Add(Me.numSlope)
        Me.Controls.Add(Me.lblCoeff)
        Me.Controls.Add(Me.numCoeff)
        Me.Controls.Add(Me.lblSurfType)
        Me.Controls.Add(Me.lstSurfTypes)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgVelEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Gutter Velocity Editor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.numCoeff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSlope, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numVel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lstSurfTypes As System.Windows.Forms.ListBox
    Friend WithEvents lblSurfType As System.Windows.Forms.Label
    Friend WithEvents numCoeff As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCoeff As System.Windows.Forms.Label
    Friend WithEvents lblSlope As System.Windows.Forms.Label
    Friend WithEvents numSlope As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblVelocity As System.Windows.Forms.Label
    Friend WithEvents numVel As System.Windows.Forms.NumericUpDown

End Class
