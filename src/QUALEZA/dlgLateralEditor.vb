' Lets the user choose the angle at which a lateral meets a trunk line, turns that angle into a
' lateral loss coefficient and draws the junction as it changes. Each change to the angle or to
' either radio button runs calcCoeff, which stores the rounded coefficient, shows it and repaints
' the picture box. import works the other way: it sets the controls from an earlier coefficient,
' and their change events then recompute the value. export returns the stored value after the
' dialog closes.
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms

Public Class dlgLateralEditor

    ''' <summary>
    ''' A, B and C are the coefficients of the quadratic A·angle² + B·angle + C, with the angle in
    ''' degrees. The curve is lowest near 90 degrees, where it gives about 0.25, and it gives 1 at 0
    ''' degrees.
    ''' </summary>
    Private Const A As Double = 0.0000926
    Private Const B As Double = -0.016667
    Private Const C As Double = 1.0#
    ''' <summary>
    ''' Holds the last value computed by calcCoeff, which is 0 when the lateral-line option is
    ''' checked.
    ''' </summary>
    Dim m_LatLossCoeff As Double

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub numAngle_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numAngle.ValueChanged
        calcCoeff()
    End Sub

    ''' <summary>
    ''' Solves the quadratic for its smaller root, so any coefficient maps to an angle of about 90
    ''' degrees or less. For example, 0.58 gives a discriminant of about 0.000122 and a root of
    ''' 0.01106, so the angle is (0.016667 - 0.01106) / 0.0001852, about 30.3.
    ''' </summary>
    Public Overloads Sub import(ByVal oldLateralLoss As Double)
        ' bSquared is B squared, and fourAC is 4*A*(1 - coefficient). Together they are the
        ' discriminant terms of the quadratic in calcCoeff.
        Dim bSquared As Double = 0.000277788889
        Dim fourAC As Double = 0.0003704 * (1.0# - oldLateralLoss)

        ' A coefficient near zero is read as the lateral-line case. The radio button is set before
        ' the angle, so the calcCoeff run that the angle change triggers already sees the right
        ' mode.
        If oldLateralLoss < 0.00000001 Then
            Me.rdoLatLine.Checked = True
            Me.numAngle.Value = 0
        Else
            Me.rdoMainLine.Checked = True

            ' Coefficients below the curve's minimum give a negative discriminant and so no real
            ' root, and the angle then falls back to 0.
            If bSquared < fourAC Then
                Me.numAngle.Value = 0
            Else
                Dim angle As Double = CSng((0.016667 - Math.Sqrt(bSquared - fourAC)) / 0.0001852)
                ' Clamping keeps the result within 0 to 180 before it is assigned to the control.
                If angle < 0 Then
                    Me.numAngle.Value = 0
                ElseIf angle > 180 Then
                    Me.numAngle.Value = 180
                Else
                    Me.numAngle.Value = angle
                End If
            End If
        End If

    End Sub

    Public Overloads Function export() As Double
        Return m_LatLossCoeff
    End Function

    ''' <summary>
    ''' Centres the drawing in the box. The trunk runs right for 40% of the width, and the red
    ''' lateral leaves the centre at 180 minus the chosen angle. Because screen y grows downward,
    ''' the lateral leans below the trunk: 0 degrees points it straight left and 90 points it
    ''' straight down.
    ''' </summary>
    Private Sub pbViewer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbViewer.Paint
        Dim p1, p2 As Point
        p1.X = pbViewer.ClientRectangle.X + (pbViewer.ClientRectangle.Width / 2)
        p1.Y = pbViewer.ClientRectangle.Y + (pbViewer.ClientRectangle.Height / 2)
        Dim width As Integer = pbViewer.ClientRectangle.Width / 20
        Dim height As Integer = pbViewer.ClientRectangle.Height / 20
        Dim pip As New Rectangle(p1.X - width / 2, p1.Y - height / 2, width, height)
        Dim dist As Integer = pbViewer.ClientRectangle.Width * 4 / 10

        If Me.rdoLatLine.Checked Then
            'write over angle
            Dim fnt As New Font(FontFamily.GenericSerif, 14, FontStyle.Regular, GraphicsUnit.Point)
            Dim msg As String = "Lateral Losses only apply" & vbCrLf & " to trunk lines."
            Dim sz As SizeF = e.Graphics.MeasureString(msg, fnt)
            p2.X = p1.X - sz.Width / 2
            p2.Y = p1.Y - sz.Height / 2
            e.Graphics.DrawString(msg, fnt, Brushes.Black, p2.X, p2.Y)
            fnt.Dispose()
        Else
            'Draw lines
            Dim pen1 As New Pen(Color.Black, 2)
            p2.X = p1.X + dist
            p2.Y = p1.Y
            e.Graphics.DrawLine(pen1, p1, p2)

            Dim msg As String

            msg = "Outgoing"
            Dim fnt As New Font(FontFamily.GenericSerif, 12, FontStyle.Regular, GraphicsUnit.Point)
            Dim drawFont As New Font(FontFamily.GenericSerif, 14, FontStyle.Regular, GraphicsUnit.Point)
            Dim sz As SizeF = e.Graphics.MeasureString(msg, fnt)
            p2.X = p1.X + dist / 2 - sz.Width / 2
            p2.Y = p1.Y - sz.Height - 5
            e.Graphics.DrawString(msg, drawFont, Brushes.Black, p2.X, p2.Y)

            'Angle line
            Dim x1, y1 As Integer
            Dim rad As Double = CSng((180 - Convert.ToSingle(Me.numAngle.Value)) * Math.PI / 180)
            x1 = p1.X + dist * Math.Cos(rad)
            y1 = p1.Y + dist * Math.Sin(rad)
            p2.X = x1
            p2.Y = y1
            pen1.Color = Color.Red
            e.Graphics.DrawLine(pen1, p2, p1)

            msg = "Lateral"
            sz = e.Graphics.MeasureString(msg, fnt)

            ' When rad is below π/2 the angle is over 90 and the lateral heads right, so the label
            ' moves left by its own width plus 10 to sit beside the line.
            If rad < Math.PI / 2 Then
                x1 = p1.X + (dist / 2 + sz.Width / 2) * Math.Cos(rad) - sz.Width - 10
                y1 = p1.Y + dist / 2 * Math.Sin(rad) + 5
            Else
                x1 = p1.X + (dist / 2 + sz.Width / 2) * Math.Cos(rad) + 5
                y1 = p1.Y + dist / 2 * Math.Sin(rad) + 5
            End If

            p2.X = x1
            p2.Y = y1
            e.Graphics.DrawString(msg, drawFont, Brushes.Red, p2.X, p2.Y)
            'Draw pippy
            e.Graphics.FillEllipse(Brushes.DarkGray, pip)
            pen1.Dispose()
            fnt.Dispose()
            drawFont.Dispose()
        End If

    End Sub

    Private Sub rdoMainLine_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoMainLine.CheckedChanged
        calcCoeff()
    End Sub

    Private Sub rdoLatLine_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoLatLine.CheckedChanged
        calcCoeff()
    End Sub

    ''' <summary>
    ''' For example, 30 degrees on a trunk gives 0.0000926·900 − 0.016667·30 + 1, about 0.5833,
    ''' which rounds to 0.58. An angle of exactly 0 skips the formula and yields 1.
    ''' </summary>
    Private Sub calcCoeff()
        Dim angle, coeff As Double
        angle = Convert.ToSingle(numAngle.Value)

        If Me.rdoMainLine.Checked Then
            If Math.Abs(angle) < 0.00000001 Then
                coeff = 1.0#
            Else
                coeff = CSng(A * angle ^ 2 + B * angle + C)
            End If
            If coeff > 1.0# Then coeff = 1.0#
            If coeff < 0.25 Then coeff = 0.25
        Else
            coeff = 0.0#
        End If

        ' Rounding to two places keeps the stored value equal to the one shown in the label.
        coeff = CSng(Math.Round(coeff, 2))
        m_LatLossCoeff = coeff
        Me.lblBL.Text = m_LatLossCoeff.ToString("0.00")
        ' Invalidate makes pbViewer_Paint redraw with the new angle and mode.
        Me.pbViewer.Invalidate()
    End Sub

End Class
