<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgManning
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
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.lstDefaultValues = New System.Windows.Forms.ListBox()
        Me.lblList = New System.Windows.Forms.Label()
        Me.lblCustomValue = New System.Windows.Forms.Label()
        Me.numValue = New System.Windows.Forms.NumericUpDown()
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.numValue, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(115, 223)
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
        'lstDefaultValues
        '
        Me.lstDefaultValues.FormattingEnabled = True
        Me.lstDefaultValues.Items.AddRange(New Object() {"Brass: Smooth - 0.010", "Brickwork: Glazed - 0.013", "Brickwork: Mortar Lined - 0.015", "Brickwork: Sanitary Sewer - 0.013", "Brickwork: Paved Invert - 0.019", "Brickwork: Rubble Masonry - 0.025", "Cast Iron: Coated - 0.013", "Cast Iron: Uncoated - 0.014", "Cement: Neat Surface - 0.011", "Cement: Mortar - 0.013", "Clay: Drainage Tile - 0.013", "Clay: Vitrified Sewer - 0.014", "Clay: Vitrified Sewer w/ Manholes - 0.015", "Clay: Vitrified Sewer w/ Open Joint - 0.016", "Concrete: Culvert, clean - 0.011", "Concrete: Culvert, with debris - 0.013", "Concrete: Finished - 0.012", "Concrete: Sewer - 0.015", "Concrete: Unfinished, steel form - 0.013", "Concrete: Unfinished, smooth wood form - 0.014", "Concrete: Unfinished,  rough wood form - 0.017", "Corrugated Metal: Subdrain - 0.019", "Corrugated Metal: Stormdrain - 0.024", "Steel: Lockbar/Welded - 0.012", "Steel: Rivited/Spiral - 0.016", "Wrought Iron: Black - 0.014", "Wrought Iron: Galvanized - 0.016", "Wood: Stave - 0.012", "Wood: Laminated, Treated - 0.012", "Custom"})
        Me.lstDefaultValues.Location = New System.Drawing.Point(16, 32)
        Me.lstDefaultValues.Name = "lstDefaultValues"
        Me.lstDefaultValues.ScrollAlwaysVisible = True
        Me.lstDefaultValues.Size = New System.Drawing.Size(249, 147)
        Me.lstDefaultValues.TabIndex = 1
        Me.ttHelp.SetToolTip(Me.lstDefaultValues, "Additional values at: http://stream.fs.fed.us/fishxing/help/8_Hydraulic_Referenc" & _
        "e/Mannings_n_Tables.htm")
        '
        'lblList
        '
        Me.lblList.AutoSize = True
        Me.lblList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblList.Location = New System.Drawing.Point(13, 16)
        Me.lblList.Name = "lblList"
        Me.lblList.Size = New System.Drawing.Size(91, 13)
        Me.lblList.TabIndex = 2
        Me.lblList.Text = "Sewer Material"
        '
        'lblCustomValue
        '
        Me.lblCustomValue.AutoSize = True
        Me.lblCustomValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomValue.Location = New System.Drawing.Point(12, 182)
        Me.lblCustomValue.Name = "lblCustomValue"
        Me.lblCustomValue.Size = New System.Drawing.Size(39, 13)
        Me.lblCustomValue.TabIndex = 3
        Me.lblCustomValue.Text = "Value"
        '
        'numValue
        '
        Me.numValue.DecimalPlaces = 3
        Me.numValue.Increment = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numValue.Location = New System.Drawing.Point(13, 198)
        Me.numValue.Name = "numValue"
        Me.numValue.Size = New System.Drawing.Size(249, 20)
        Me.numValue.TabIndex = 4
        Me.numValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numValue.Value = New Decimal(New Integer() {13, 0, 0, 196608})
        '
        'dlgManning
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(273, 264)
        Me.Controls.Add(Me.numValue)
        Me.Controls.Add(Me.lblCustomValue)
        Me.Controls.Add(Me.lblList)
        Me.Controls.Add(Me.lstDefaultValues)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgManning"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Mannings n Editor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.numValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lstDefaultValues As System.Windows.Forms.ListBox
    Friend WithEvents lblList As System.Windows.Forms.Label
    Friend WithEvents lblCustomValue As System.Windows.Forms.Label
    Friend WithEvents numValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents ttHelp As System.Windows.Forms.ToolTip

End Class
