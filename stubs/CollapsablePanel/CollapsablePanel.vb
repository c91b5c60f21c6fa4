''' <summary>
''' Replaces an outside control that no package serves: a panel whose caption bar shows Text and,
''' when clicked, collapses the panel to CollapsedHeight or expands it to ExpandedHeight. With
''' ResizeParent the parent grows or shrinks by the same amount.
''' </summary>
Public Class CollapsablePanel
    Inherits System.Windows.Forms.Panel

    Private m_expanded As Boolean = True
    Private m_collapsed_height As UInteger = 25
    Private m_expanded_height As UInteger = 120
    Private m_resize_parent As Boolean = False

    Public Sub New()
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property CollapsedHeight() As UInteger
        Get
            Return m_collapsed_height
        End Get
        Set(ByVal Value As UInteger)
            m_collapsed_height = Value
            If Not m_expanded Then Me.Height = CInt(Value)
            Me.Invalidate()
        End Set
    End Property

    Public Property ExpandedHeight() As UInteger
        Get
            Return m_expanded_height
        End Get
        Set(ByVal Value As UInteger)
            m_expanded_height = Value
            If m_expanded Then Me.Height = CInt(Value)
        End Set
    End Property

    Public Property Expanded() As Boolean
        Get
            Return m_expanded
        End Get
        Set(ByVal Value As Boolean)
            If Value = m_expanded Then Return
            m_expanded = Value
            Dim new_height As Integer = CInt(If(Value, m_expanded_height, m_collapsed_height))
            Dim change As Integer = new_height - Me.Height
            Me.Height = new_height
            If m_resize_parent And Not Me.Parent Is Nothing Then Me.Parent.Height += change
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' When set, collapsing or expanding also changes the parent's height by the same amount.
    ''' </summary>
    Public Property ResizeParent() As Boolean
        Get
            Return m_resize_parent
        End Get
        Set(ByVal Value As Boolean)
            m_resize_parent = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseClick(e)
        If e.Y < m_collapsed_height Then Me.Expanded = Not m_expanded
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim bar As New Rectangle(0, 0, Me.ClientSize.Width, CInt(m_collapsed_height))
        e.Graphics.FillRectangle(SystemBrushes.ControlDark, bar)
        Dim sign As String = If(m_expanded, "-", "+")
        TextRenderer.DrawText(e.Graphics, "[" & sign & "] " & Me.Text, Me.Font, bar, SystemColors.ControlLightLight, _
                              TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
    End Sub

End Class
