''' <summary>
''' A dialog for editing a flow velocity and a slope, which are linked through a coefficient by the
''' rule velocity = coefficient × √(slope percent / 100). The caller loads values with import and
''' reads them back with export. Editing the coefficient, the slope or the surface type recalculates
''' velocity. The shared updating flag stops the ValueChanged handlers from re-entering while
''' controls are set from code.
''' </summary>
Public Class dlgVelEditor
    Public updating As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        updating = False

    End Sub

    ''' <summary>
    ''' Slope arrives as a fraction and is shown as a percent. For example, velocity 1 and slope
    ''' 0.04 give 4% and a coefficient of 1/√0.04 = 5.
    ''' </summary>
    Public Sub import(ByVal velocity As Double, ByVal slope As Double)
        If Not updating Then
            updating = True
            numVel.Value = velocity
            numSlope.Value = CDec(slope) * 100
            ' The threshold avoids dividing by zero, and Min keeps the coefficient within the
            ' control's range.
            If slope > 0.00000001 Then
                numCoeff.Value = Math.Min(CDec(velocity / (slope ^ 0.5)), numCoeff.Maximum)
            End If
            updating = False
        End If
        ' This runs after updating is cleared, so lstSurfTypes_SelectedIndexChanged runs
        ' recalculate. Index 6 has no preset.
        If slope < 0.00000001 Or velocity < 0.00000001 Then
            lstSurfTypes.SelectedIndex = 5
        Else
            lstSurfTypes.SelectedIndex = 6
        End If
    End Sub
    Public Sub export(ByRef velocity As Double, ByRef slope As Double)
        velocity = numVel.Value
        ' This turns the percent shown back into a fraction.
        slope = numSlope.Value / 100
    End Sub
    Private Sub recalculate()
        ' For example, a coefficient of 5 at 4% gives 5 × √0.04 = 1.0.
        numVel.Value = numCoeff.Value * (CDbl(numSlope.Value) / 100) ^ 0.5
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub numCoeff_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numCoeff.ValueChanged
        If updating Then Exit Sub
        updating = True
        ' A hand-typed coefficient selects index 6, which matches no preset.
        lstSurfTypes.SelectedIndex = 6
        recalculate()
        updating = False
    End Sub
    Private Sub numSlope_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numSlope.ValueChanged
        If updating Then Exit Sub
        updating = True
        recalculate()
        updating = False
    End Sub

    Private Sub lstSurfTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSurfTypes.SelectedIndexChanged
        If updating Then Exit Sub
        updating = True
        Select Case lstSurfTypes.SelectedIndex
            Case 0   'Heavy meadow
                numCoeff.Value = 2.5
            Case 1  'Tillage/field
                numCoeff.Value = 5
            Case 2  'Short pasture
                numCoeff.Value = 7
            Case 3  'Nearly bare
                numCoeff.Value = 10
            Case 4  'Grassed waterway
                numCoeff.Value = 15
            Case 5  'Paved area/shallow paved swale
                numCoeff.Value = 20
        End Select
        recalculate()
        updating = False
    End Sub
End Class
