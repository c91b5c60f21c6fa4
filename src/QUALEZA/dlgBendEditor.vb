' Dialog that turns a bend angle and a flat or shaped bottom choice into a bend loss coefficient
' and draws the bend. A change to the angle or the bottom option calls calcCoeff, which stores the
' rounded coefficient, updates the label and invalidates the picture box so pbViewer_Paint redraws
' both arms. import sets the angle from an earlier coefficient, which raises ValueChanged when the
' value actually changes. export returns the last computed value.
Imports System.Drawing.Drawing2D
Public Class dlgBendEditor

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Written only by calcCoeff and returned by export. It stays 0 until an angle or option change
    ''' has run calcCoeff.
    ''' </summary>
    Private m_BendLossCoeff As Double

    'flat bottom constants
    Const A As Double = 0.0001445
    Const B As Double = 0.0014
    Const C As Double = 0.025

    'shaped bottom constants
    Const A2 As Double = 0.000108
    Const B2 As Double = 0.0011
    Const C2 As Double = 0.025

    Private Sub numAngle_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numAngle.ValueChanged
        calcCoeff()
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Inverts the flat-bottom quadratic A·θ² + B·θ + C = oldBendLoss using its larger root:
    ''' 0.00000196 is B², 0.000578 is 4A and 0.000289 is 2A. The shaped constants are never used
    ''' here, so with shaped selected the recomputed coefficient differs from the one passed in.
    ''' </summary>
    Public Sub import(ByVal oldBendLoss As Double)

        'This will import the last value of the bend coefficent
        'then prepare and the display
        Dim bSquared As Double = 0.00000196
        Dim fourAC As Double = 0.000578 * (C - oldBendLoss)

        If bSquared < fourAC Then
            numAngle.Value = 0
        Else
            ' For 0.1 the discriminant is 0.00000196 + 0.00004335, giving (−0.0014 + 0.00673) /
            ' 0.000289 ≈ 18.4 degrees. For 0.025 it gives 0. The result is clamped to 0–180.
            Dim angle As Double = CSng((-0.0014 + Math.Sqrt(bSquared - fourAC)) / 0.000289)
            If angle < 0 Then
                numAngle.Value = 0
            ElseIf angle > 180 Then
                numAngle.Value = 180
            Else
                numAngle.Value = angle
            End If
        End If

    End Sub

    Public Function export() As Double
        Return m_BendLossCoeff
    End Function

    ''' <summary>
    ''' The outgoing arm points right. The incoming arm is drawn at 180 minus the chosen angle, with
    ''' screen Y pointing down: 0 degrees puts it straight left, 90 straight down, and 180 on top of
    ''' the outgoing arm. Arm length is 40% of the width, and the node is a tenth of the client
    ''' size.
    ''' </summary>
    Private Sub pbViewer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbViewer.Paint

        'Graphics

        'center point
        Dim centerX As Integer
        Dim centerY As Integer
        'points
        Dim firstPoint As Point
        Dim secondPoint As Point
        'rectangles
        Dim nodeWidth As Integer
        Dim nodeHeight As Integer

        Dim dmRect As Rectangle

        'length of arm
        Dim armR As Integer

        Dim armPen As Pen

        'get the size of the drawing area
        centerX = pbViewer.ClientRectangle.X + pbViewer.ClientRectangle.Width / 2
        centerY = pbViewer.ClientRectangle.Y + pbViewer.ClientRectangle.Height / 2

        nodeWidth = pbViewer.ClientRectangle.Width / 10
        nodeHeight = pbViewer.ClientRectangle.Height / 10

        dmRect = New Rectangle(centerX - (nodeWidth / 2), centerY - (nodeHeight / 2), nodeWidth, nodeHeight)

        armR = pbViewer.ClientRectangle.Width * 4 / 10

        'draw arm
        armPen = New Pen(Color.Black, 2)
        ' Labels are measured with the 12-point font but drawn with the 14-point one.
        Dim measureFont As New Font(FontFamily.GenericSerif, 12, FontStyle.Regular, GraphicsUnit.Point)
        Dim drawFont As New Font(FontFamily.GenericSerif, 14, FontStyle.Regular, GraphicsUnit.Point)

        firstPoint = New Point(centerX + armR, centerY)

        e.Graphics.DrawLine(armPen, New Point(centerX, centerY), firstPoint)


        Dim str As String = "Outgoing"

        'determine the length of the string
        Dim strSz As SizeF = e.Graphics.MeasureString(str, measureFont)

        firstPoint = New Point(centerX + (armR / 2) - (strSz.Width / 2), centerY - strSz.Height - 5)
        e.Graphics.DrawString(str, drawFont, Brushes.Black, firstPoint.X, firstPoint.Y)

        Dim radian As Double = CSng((180 - CSng(numAngle.Value)) * Math.PI / 180)
        Dim arm2X As Integer = centerX + (armR * System.Math.Cos(radian))
        Dim arm2Y As Integer = centerY + (armR * System.Math.Sin(radian))
        secondPoint = New Point(arm2X, arm2Y)

        armPen.Color = Color.Red
        e.Graphics.DrawLine(armPen, secondPoint, New Point(centerX, centerY))

        ' The incoming label is placed near the arm's midpoint, pushed out by half its width. For
        ' angles up to 90 it is offset right and down; otherwise it is moved left by its width
        ' plus 10.
        str = "Incoming"

        'determine the length of the string
        strSz = e.Graphics.MeasureString(str, measureFont)

        'now calculate the distance from the origin where we have enough room

        If radian >= (Math.PI / 2) Then
            arm2X = centerX + (armR / 2 + strSz.Width / 2) * System.Math.Cos(radian) + 5
            arm2Y = centerY + (armR / 2) * System.Math.Sin(radian) + 5
        Else
            arm2X = centerX + (armR / 2 + strSz.Width / 2) * System.Math.Cos(radian) - strSz.Width - 10
            arm2Y = centerY + (armR / 2) * System.Math.Sin(radian) + 5
        End If

        secondPoint = New Point(arm2X, arm2Y)

        e.Graphics.DrawString(str, drawFont, Brushes.Red, secondPoint.X, secondPoint.Y)

        'draw the node in the center
        e.Graphics.FillEllipse(Brushes.DarkGray, dmRect)

        ' The pen and fonts are created on every paint and disposed here.
        armPen.Dispose()
        measureFont.Dispose()
        drawFont.Dispose()


    End Sub

    Private Sub rdoFlat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoFlat.CheckedChanged
        calcCoeff()
    End Sub

    ''' <summary>
    ''' Switching options fires CheckedChanged on both buttons, so calcCoeff runs twice with the
    ''' same result.
    ''' </summary>
    Private Sub rdoShaped_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoShaped.CheckedChanged
        calcCoeff()
    End Sub

    ''' <summary>
    ''' Flat at 90 degrees gives 0.0001445·8100 + 0.0014·90 + 0.025 = 1.32145, shown as 1.32. Shaped
    ''' at 90 gives 0.8748 + 0.099 + 0.025 = 0.9988, shown as 1.00. Any state other than flat uses
    ''' the shaped constants.
    ''' </summary>
    Private Sub calcCoeff()
        Dim theta As Double = CSng(numAngle.Value)

        Dim bloss As Double
        If rdoFlat.Checked Then
            bloss = CSng(A * theta ^ 2 + B * theta + C)
        Else
            bloss = CSng(A2 * theta ^ 2 + B2 * theta + C2)

        End If

        bloss = CSng(Math.Round(bloss, 2))

        m_BendLossCoeff = bloss

        lblBL.Text = m_BendLossCoeff.ToString("0.00")

        ' Invalidate repaints pbViewer so the drawing follows the new angle.
        pbViewer.Invalidate()
    End Sub
End Class
