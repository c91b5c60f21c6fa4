' Defines abstract connector elements drawn as a line from a parent connect point to a child
' connect point, with a small circle marking the child end. A LineElement is a child of one parent
' and a parent of a children collection. The twin-point setters keep joined ends together: setting
' ChildConnectPoint copies the point into every child's ParentConnectPoint, and setting
' ParentConnectPoint copies it back into the parent's ChildConnectPoint unless the parent is in
' the middle of that push, which MovingChildren signals. When the container reports
' GUIWillMaintainPositions, both setters only store the value. DualLineElement adds a second line
' drawn 4 units to the side of the first.
Imports System.ComponentModel

<System.Serializable()> _
    Public MustInherit Class LineElement
    Inherits FSAGUIElement
    Implements IFSAGUIChild
    Implements IFSAGUIParent
    Implements IFSAGUITwinPointObject


    Protected m_Parent As FSAGUIElement
    Protected m_Children As FSAGUIElementCollection
    Protected m_ParentConnectPoint, m_ChildConnectPoint As PointF
    ''' <summary>
    ''' True only while the ChildConnectPoint setter is pushing a new point into the children, which
    ''' lets each child skip writing the point back here.
    ''' </summary>
    Protected m_MovingChildren As Boolean

    Protected Sub New()
        m_Children = New FSAGUIElementCollection(Nothing)
    End Sub

#Region "GUI Functions"

    ''' <summary>
    ''' In full mode, the tolerance is the larger of the line weight and ClickTolerance. The ends
    ''' are tested before the body, and the child end before the parent end. For example, with a
    ''' tolerance of 5, a child distance of 7 and a parent distance of 3, the result is
    ''' ParentConnectPoint. In child-only mode just the child end is tested, against ClickTolerance
    ''' alone. The parent and line distances are then left at zero, but they are never read in that
    ''' mode.
    ''' </summary>
    Public Overrides Function GetClick(ByVal Target As System.Drawing.PointF, Optional ByVal GetChildOnly As Boolean = False) As ClickTarget

        Dim ChildDistance As Single = GraphicsTools.GetDistanceToPoint(Target, m_ChildConnectPoint)
        Dim ParentDistance, LineDistance As Single

        If GetChildOnly = False Then
            ParentDistance = GraphicsTools.GetDistanceToPoint(Target, m_ParentConnectPoint)
            LineDistance = GraphicsTools.GetDistanceToLine(m_ChildConnectPoint, m_ParentConnectPoint, Target)
        End If
        ' The reported distance is the smallest of the measured distances, and it is returned even
        ' when the result is None.
        Dim ActualDistance As Single = ChildDistance
        If GetChildOnly = False Then
            If ParentDistance < ActualDistance Then ActualDistance = ParentDistance
            If LineDistance < ActualDistance Then ActualDistance = LineDistance
        End If

        Dim TargetClick As ClickTarget.ClickPoints
        Dim CloseDistance As Single

        If GetChildOnly = False Then
            CloseDistance = If(Me.m_line_weight > ClickTolerance, Me.m_line_weight, ClickTolerance)
            If CloseDistance >= ChildDistance Then
                TargetClick = ClickTarget.ClickPoints.ChildConnectPoint
            ElseIf CloseDistance >= ParentDistance Then
                TargetClick = ClickTarget.ClickPoints.ParentConnectPoint
            ElseIf CloseDistance >= LineDistance Then
                TargetClick = ClickTarget.ClickPoints.Body
            Else
                TargetClick = ClickTarget.ClickPoints.None
            End If
        Else
            CloseDistance = ClickTolerance
            If ChildDistance <= CloseDistance Then
                TargetClick = ClickTarget.ClickPoints.ChildConnectPoint
            Else
                TargetClick = ClickTarget.ClickPoints.None
            End If
        End If

        Return New ClickTarget(Me, TargetClick, ActualDistance)
    End Function

    Public Overrides Sub Draw(ByVal g As Drawing.Graphics, ByVal TargetRect As System.Drawing.RectangleF)
        '#### PERFORM CUI Bounds CHECK ####
        Dim ParentViewportPosition As Integer = 0
        Dim ChildViewportPosition As Integer = 0
        Dim ShowLabel As Boolean = False
        ' Each endpoint gets one flag for every side of the view rectangle it lies beyond. If both
        ' endpoints share a flag, the whole segment is off that side and nothing is drawn. For
        ' example, with both ends left of the view, the shared left bit skips the drawing. With
        ' one end left of the view and the other right of it, the AND is zero and the line is
        ' drawn across.
        If m_ParentConnectPoint.X < TargetRect.Left Then ParentViewportPosition = ParentViewportPosition Or GraphicsTools.ViewportPoints.left
        If m_ParentConnectPoint.X > TargetRect.Right Then ParentViewportPosition = ParentViewportPosition Or GraphicsTools.ViewportPoints.right
        If m_ParentConnectPoint.Y < TargetRect.Top Then ParentViewportPosition = ParentViewportPosition Or GraphicsTools.ViewportPoints.top
        If m_ParentConnectPoint.Y > TargetRect.Bottom Then ParentViewportPosition = ParentViewportPosition Or GraphicsTools.ViewportPoints.bottom
        If m_ChildConnectPoint.X < TargetRect.Left Then ChildViewportPosition = ChildViewportPosition Or GraphicsTools.ViewportPoints.left
        If m_ChildConnectPoint.X > TargetRect.Right Then ChildViewportPosition = ChildViewportPosition Or GraphicsTools.ViewportPoints.right
        If m_ChildConnectPoint.Y < TargetRect.Top Then ChildViewportPosition = ChildViewportPosition Or GraphicsTools.ViewportPoints.top
        If m_ChildConnectPoint.Y > TargetRect.Bottom Then ChildViewportPosition = ChildViewportPosition Or GraphicsTools.ViewportPoints.bottom
        ' This exit comes before any pen or brush is created, so nothing needs disposing here.
        If (ParentViewportPosition And ChildViewportPosition) <> 0 Then Exit Sub
        '### DRAW ME ###
        Dim DrawingBrush As Brush
        Dim DrawingPen As Pen

        If m_Selected Then
            DrawingPen = New Pen(m_SelectedColor)
            DrawingBrush = New SolidBrush(m_SelectedColor)
        Else
            DrawingPen = New Pen(m_Color)
            DrawingBrush = New SolidBrush(m_Color)
        End If
        If Not Container Is Nothing Then
            If Not Container.Options Is Nothing Then
                ' The arrow cap is set on the start of the line, which is drawn from the parent
                ' point, so the arrow sits at the parent end. The cap object belongs to the
                ' container, which creates it on first use and shares it among all lines.
                If Container.Options.Contains("Arrows") AndAlso CBool(Container.Options.Item("Arrows")) Then
                    If Container.DrawingCap Is Nothing Then Container.SetupDrawingCap()
                    DrawingPen.StartCap = System.Drawing.Drawing2D.LineCap.Custom
                    DrawingPen.CustomStartCap = Container.DrawingCap
                End If
                If Container.Options.Contains("Labels") AndAlso CBool(Container.Options.Item("Labels")) Then
                    ShowLabel = True
                End If
            End If
        End If
        ' The dash style applies to the line only. It is reset to solid before the child-end
        ' circle is drawn.
        DrawingPen.DashStyle = Me.DashType
        DrawingPen.Width = 2
        g.DrawLine(DrawingPen, ParentConnectPoint, ChildConnectPoint)
        DrawingPen.DashStyle = Drawing2D.DashStyle.Solid
        ' An 8 by 8 box offset by 4 in each direction centres the full 360-degree circle on the
        ' child point.
        g.DrawArc(DrawingPen, m_ChildConnectPoint.X - 4, m_ChildConnectPoint.Y - 4, 8, 8, 0, 360)
        DrawingPen.Dispose()

        ' The brush is still needed for the label, so it is disposed only after the label is
        ' drawn.
        If ShowLabel Then GraphicsTools.DrawName(Me, Me.Name, DrawingBrush, g)

        DrawingBrush.Dispose()
    End Sub

    Public Overrides Function IsContainedBy(ByVal TargetRect As System.Drawing.RectangleF) As Boolean
        Return (TargetRect.Contains(m_ChildConnectPoint) And TargetRect.Contains(m_ParentConnectPoint))
    End Function

    ''' <summary>
    ''' Subclasses override this to change the line's dash pattern; the default is a solid line.
    ''' </summary>
    Protected Overridable ReadOnly Property DashType() As System.Drawing.Drawing2D.DashStyle
        Get
            Return System.Drawing.Drawing2D.DashStyle.Solid
        End Get
    End Property

#End Region

#Region "GUI Interfaces"

    ' IFSAGUIChild
    <Browsable(False)> Public Property Parent() As FSAGUIElement Implements IFSAGUIChild.Parent
        Get
            Return m_Parent
        End Get
        Set(ByVal Value As FSAGUIElement)
            m_Parent = Value
            ' Assigning a parent snaps this line's parent end onto the parent's child end. The
            ' parent must implement IFSAGUITwinPointObject, or the cast throws.
            If Not m_Parent Is Nothing Then m_ParentConnectPoint = CType(m_Parent, IFSAGUITwinPointObject).ChildConnectPoint
        End Set
    End Property

    ' IFSAGUIParent
    <Browsable(False)> Public Property Children() As FSAGUIElementCollection Implements IFSAGUIParent.Children
        Get
            Return m_Children
        End Get
        Set(ByVal Value As FSAGUIElementCollection)
            m_Children = Value
        End Set
    End Property

    ' IFSAGUITwinPointObject
    <Browsable(False)> Public Property ParentConnectPoint() As System.Drawing.PointF Implements IFSAGUITwinPointObject.ParentConnectPoint
        Get
            Return m_ParentConnectPoint
        End Get
        Set(ByVal Value As System.Drawing.PointF)
            ' When the container maintains positions itself, the value is only stored and nothing
            ' is propagated.
            If MyBase.Container IsNot Nothing AndAlso MyBase.Container.GUIWillMaintainPositions = True Then
                m_ParentConnectPoint = Value
                Exit Property
            End If
            If Not m_Parent Is Nothing Then
                Dim TwinParent As IFSAGUITwinPointObject = CType(m_Parent, IFSAGUITwinPointObject)
                m_ParentConnectPoint = value
                ' While the parent is pushing its child point into its children, writing back
                ' would call the parent's setter again, which would call this setter again, and so
                ' on without end. Otherwise, moving this end moves the parent's child end, and
                ' that in turn moves the parent ends of all its sibling lines.
                If TwinParent.MovingChildren = False Then
                    TwinParent.ChildConnectPoint = value
                End If
            Else
                m_ParentConnectPoint = Value
            End If
        End Set
    End Property

    <Browsable(False)> Public Property ChildConnectPoint() As System.Drawing.PointF Implements IFSAGUITwinPointObject.ChildConnectPoint
        Get
            Return m_ChildConnectPoint
        End Get
        Set(ByVal Value As System.Drawing.PointF)
            If MyBase.Container IsNot Nothing AndAlso MyBase.Container.GUIWillMaintainPositions = True Then
                m_ChildConnectPoint = Value
                Exit Property
            End If
            m_ChildConnectPoint = Value
            ' Every child must implement IFSAGUITwinPointObject for this loop's cast. The flag is
            ' set before the loop so that each child's ParentConnectPoint setter skips the
            ' write-back and the push does not repeat.
            m_MovingChildren = True
            For Each LE As IFSAGUITwinPointObject In Me.Children.Values()
                LE.ParentConnectPoint = Value
            Next
            m_MovingChildren = False
        End Set
    End Property

    <Browsable(False)> Public ReadOnly Property MovingChildren() As Boolean Implements IFSAGUITwinPointObject.MovingChildren
        Get
            Return m_MovingChildren
        End Get
    End Property

    ' Remove FSAGUIElement's Container Property.
    <Browsable(False)> Public Overrides Property Container() As FSASystem
        Get
            Return m_Container
        End Get
        Set(ByVal Value As FSASystem)
            m_Container = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' A line element drawn as two parallel lines, for subclasses that override both dash styles.
''' </summary>
<System.Serializable()> _
Public MustInherit Class DualLineElement
    Inherits LineElement

    Protected Sub New()
        MyBase.New()
    End Sub


    Protected Overridable ReadOnly Property SecondaryDashType() As System.Drawing.Drawing2D.DashStyle
        Get
            Return System.Drawing.Drawing2D.DashStyle.Solid
        End Get
    End Property

    ''' <summary>
    ''' The pens are created before the viewport test, so the early exit below must dispose them.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As Drawing.Graphics, ByVal TargetRect As System.Drawing.RectangleF)
        Dim ShowLabel As Boolean
        'Calculate shift and figure endpoints of the secondary line.
        Dim Slope As Double ' Angle of attack between the two endpoints, in radians.
        Dim deltaX, deltaY As Integer ' Shift values.
        Dim my_brush As Brush
        Dim MainLine, SecondaryLine As Pen

        If m_Selected Then
            MainLine = New Pen(m_SelectedColor)
            SecondaryLine = New Pen(m_SelectedColor)
            my_brush = New SolidBrush(m_SelectedColor)
        Else
            MainLine = New Pen(m_Color)
            SecondaryLine = New Pen(m_Color)
            my_brush = New SolidBrush(m_Color)
        End If

        MainLine.DashStyle = DashType
        MainLine.Width = 2
        SecondaryLine.DashStyle = Me.SecondaryDashType
        SecondaryLine.Width = 2

        Dim ParentViewportPosition As Integer = 0
        Dim ChildViewportPosition As Integer = 0
        If m_ParentConnectPoint.X < TargetRect.Left Then ParentViewportPosition = ParentViewportPosition Or GraphicsTools.ViewportPoints.left
        If m_ParentConnectPoint.X > TargetRect.Right Then ParentViewportPosition = ParentViewportPosition Or GraphicsTools.ViewportPoints.right
        If m_ParentConnectPoint.Y < TargetRect.Top Then ParentViewportPosition = ParentViewportPosition Or GraphicsTools.ViewportPoints.top
        If m_ParentConnectPoint.Y > TargetRect.Bottom Then ParentViewportPosition = ParentViewportPosition Or GraphicsTools.ViewportPoints.bottom
        If m_ChildConnectPoint.X < TargetRect.Left Then ChildViewportPosition = ChildViewportPosition Or GraphicsTools.ViewportPoints.left
        If m_ChildConnectPoint.X > TargetRect.Right Then ChildViewportPosition = ChildViewportPosition Or GraphicsTools.ViewportPoints.right
        If m_ChildConnectPoint.Y < TargetRect.Top Then ChildViewportPosition = ChildViewportPosition Or GraphicsTools.ViewportPoints.top
        If m_ChildConnectPoint.Y > TargetRect.Bottom Then ChildViewportPosition = ChildViewportPosition Or GraphicsTools.ViewportPoints.bottom
        If (ParentViewportPosition And ChildViewportPosition) <> 0 Then
            MainLine.Dispose()
            SecondaryLine.Dispose()
            my_brush.Dispose()
            Exit Sub
        End If

        ' Atan2 of the child-minus-parent offset gives the line's direction, and adding a quarter
        ' turn gives the perpendicular. The perpendicular is scaled by 4 and rounded. For example,
        ' a horizontal line from (0,0) to (10,0) has angle 0, which becomes pi/2 and gives a shift
        ' of (0,4), so the second line runs 4 units below on a y-down surface.
        Slope = Math.Atan2(CDbl(m_ChildConnectPoint.Y - ParentConnectPoint.Y), CDbl(m_ChildConnectPoint.X - m_ParentConnectPoint.X))
        Slope += (Math.PI / 2) ' Rotate 90 Degrees.
        deltaX = CInt(Math.Cos(Slope) * 4)
        deltaY = CInt(Math.Sin(Slope) * 4)
        Dim ParentPoint, ChildPoint As PointF
        ParentPoint = m_ParentConnectPoint
        ChildPoint = m_ChildConnectPoint
        ' Both ends are shifted by the same amount, so the secondary line stays parallel to the
        ' main line.
        ParentPoint.X += deltaX
        ParentPoint.Y += deltaY
        ChildPoint.X += deltaX
        ChildPoint.Y += deltaY

        If Not Container Is Nothing Then
            If Not Container.Options Is Nothing Then
                ' Only the main line gets the arrow cap; the offset line is left plain.
                If Container.Options.Contains("Arrows") AndAlso CBool(Container.Options.Item("Arrows")) Then
                    If Container.DrawingCap Is Nothing Then Container.SetupDrawingCap()
                    MainLine.StartCap = System.Drawing.Drawing2D.LineCap.Custom
                    MainLine.CustomStartCap = Container.DrawingCap
                End If
                If Container.Options.Contains("Labels") AndAlso CBool(Container.Options.Item("Labels")) Then
                    ShowLabel = True
                End If
            End If

        End If

        g.DrawLine(MainLine, m_ParentConnectPoint, m_ChildConnectPoint)
        g.DrawLine(SecondaryLine, ParentPoint, ChildPoint)
        ' The child-end circle uses MainLine, which still carries DashType here; the base class
        ' resets its pen to solid before drawing the circle.
        g.DrawArc(MainLine, m_ChildConnectPoint.X - 4, m_ChildConnectPoint.Y - 4, 8, 8, 0, 360)
        MainLine.Dispose()
        SecondaryLine.Dispose()

        If ShowLabel Then GraphicsTools.DrawName(Me, Me.Name, my_brush, g)

        my_brush.Dispose()
    End Sub

End Class
