''' <summary>
''' Shows a model status form with an LED drawn beside lblMAI from the BlinkingLED image list. A
''' background thread started on load keeps redrawing the LED from the shared IndicatorState and
''' negates that field on each pass, which makes it blink; SetIndicatorState changes the state it
''' starts from. The panel's Paint handler redraws the current image when the panel repaints.
''' Closing sets Stopping and waits for the thread before ending it.
''' </summary>
Friend Class frmModelStatus
    Inherits System.Windows.Forms.Form

    Private Enum LightIndexes
        MultiOff = 0 'A zero lets other classes use frmModelStatus.LightStates.Off and it will call LightIndexes.MultiOff
        Green = 1
        DarkGreen = 2
        Yellow = 3
        DarkYellow = 4
        Red = 5 'This is the error light color (always look at this first)
        DarkRed = 6
    End Enum

    ''' <summary>
    ''' Shared between the UI thread and the blinker thread, which writes it on every loop pass.
    ''' </summary>
    Private IndicatorState As LightStates = LightStates.MultiOff

    ''' <summary>
    ''' Set only by the Closing handler; the blinker loop checks it before each pass.
    ''' </summary>
    Private Stopping As Boolean
    Private BlinkerThread As System.Threading.Thread

    ''' <summary>
    ''' The blinker thread negates the stored value on every pass, so the value set here alternates
    ''' with its negation.
    ''' </summary>
    Public Sub SetIndicatorState(ByVal NewState As LightStates)
        IndicatorState = NewState
    End Sub

    ''' <summary>
    ''' Each LightStates case picks the image slot of the same colour and draws it at the right edge
    ''' of lblMAI plus 2 pixels. A value with no case draws nothing, so the image drawn before stays
    ''' visible.
    ''' </summary>
    Private Sub UpdateLED(ByVal g As System.Drawing.Graphics)
        Select Case IndicatorState
            Case LightStates.MultiOff 'Off
                g.DrawImageUnscaled(BlinkingLED.Images(LightIndexes.MultiOff), lblMAI.Left + lblMAI.Width + 2, lblMAI.Top)
            Case LightStates.Green 'On
                g.DrawImageUnscaled(BlinkingLED.Images(LightIndexes.Green), lblMAI.Left + lblMAI.Width + 2, lblMAI.Top)
            Case LightStates.Yellow 'Solid Yellow Error Light
                g.DrawImageUnscaled(BlinkingLED.Images(LightIndexes.Yellow), lblMAI.Left + lblMAI.Width + 2, lblMAI.Top)
            Case LightStates.Red 'Solid Red Error Light
                g.DrawImageUnscaled(BlinkingLED.Images(LightIndexes.Red), lblMAI.Left + lblMAI.Width + 2, lblMAI.Top)
            Case LightStates.DarkYellow
                g.DrawImageUnscaled(BlinkingLED.Images(LightIndexes.DarkYellow), lblMAI.Left + lblMAI.Width + 2, lblMAI.Top)
            Case LightStates.DarkRed
                g.DrawImageUnscaled(BlinkingLED.Images(LightIndexes.DarkRed), lblMAI.Left + lblMAI.Width + 2, lblMAI.Top)
            Case LightStates.DarkGreen
                g.DrawImageUnscaled(BlinkingLED.Images(LightIndexes.DarkGreen), lblMAI.Left + lblMAI.Width + 2, lblMAI.Top)
        End Select
        g.Flush()
    End Sub

    Private Sub BlinkMe()
        ' One Graphics for the panel is kept for the whole life of the thread and disposed when
        ' the loop ends.
        Dim g As System.Drawing.Graphics = pnlIndicators.CreateGraphics
        Try
            While Not Stopping
                UpdateLED(g)
                ' Values at or above MultiOff are shown for 100 ms and negative values for 500 ms,
                ' so the two phases of each blink have different lengths.
                If IndicatorState >= LightStates.MultiOff Then
                    System.Threading.Thread.Sleep(100)
                Else
                    System.Threading.Thread.Sleep(500)
                End If
                ' Flips the sign so the next pass draws the other phase of the blink.
                IndicatorState = -IndicatorState
            End While
            ' Leaves the LED showing the off image once the loop has stopped.
            g.DrawImageUnscaled(BlinkingLED.Images(LightIndexes.MultiOff), lblMAI.Left + lblMAI.Width + 2, lblMAI.Top)
        Catch ex As System.Exception
            Try
                ' On any error the thread tries to leave a dark yellow LED; a failure while
                ' drawing that is ignored.
                g.DrawImageUnscaled(BlinkingLED.Images(LightIndexes.DarkYellow), lblMAI.Left + lblMAI.Width + 2, lblMAI.Top)
            Catch ex1 As Exception
            End Try
        End Try
        g.Dispose()
    End Sub

    Private Sub frmModelStatus_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BlinkerThread = New System.Threading.Thread(AddressOf BlinkMe)
        ' Highest priority keeps the blink timing steady while the UI thread is busy.
        BlinkerThread.Priority = Threading.ThreadPriority.Highest
        BlinkerThread.Start()
    End Sub

    Private Sub frmModelStatus_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Stopping = True
        ' Waits at most 2000 ms; one loop pass sleeps at most 500 ms, so the thread normally exits
        ' within this time.
        BlinkerThread.Join(2000)
        If BlinkerThread.IsAlive Then BlinkerThread.Abort()
        BlinkerThread = Nothing
    End Sub

    Private Sub pnlIndicators_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlIndicators.Paint
        ' Redraws the current state so the LED survives a repaint between blinker passes.
        UpdateLED(e.Graphics)
    End Sub
End Class
