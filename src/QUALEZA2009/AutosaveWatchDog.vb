Imports System.Timers
Friend Class AutosaveWatchdog
    Inherits Timer
    'Handles the timing for when the autosave
    Private m_AttachedGUI As frmVIS
    Private m_IntervalsPerSave As Integer = 1
    Private m_CurrentInterval As Integer = 0


    ''' <summary>Gets or sets the attached GUI.</summary>
    Public Property AtatchedGUI() As frmVIS
        Get
            Return m_AttachedGUI
        End Get
        Set(ByVal value As frmVIS)
            m_AttachedGUI = value
        End Set
    End Property
    ''' <summary>Gets or sets the number of invervals between saves</summary>
    Public Property InvervalsPerSave() As Integer
        Get
            Return m_IntervalsPerSave
        End Get
        Set(ByVal value As Integer)
            m_IntervalsPerSave = value
        End Set
    End Property
    ''' <summary>Catches the elapsed event and tells the form to make an autosave</summary>
    Private Sub AutosaveWatchdog_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Me.Elapsed
        m_CurrentInterval += 1

        If Not m_AttachedGUI Is Nothing And m_CurrentInterval Mod m_IntervalsPerSave = 0 Then
            'We're in business!
            Try
                m_AttachedGUI.SetAutoSave()
            Catch ex As Exception

            End Try
            m_CurrentInterval = 0
        End If

    End Sub


    Private Sub InitializeComponent()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        'AutosaveWatchdog
        Me.Interval = 1000.0R
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
