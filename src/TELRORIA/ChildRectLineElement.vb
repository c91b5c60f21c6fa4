'This class extension makes available 1 Point on the GUIElement class:  A child
'connected on the tail of the rectangle as if it is a pointer.
<Serializable()> _
Public MustInherit Class ChildRectLineElement
    Inherits FSAGUIElement
    Implements IFSAGUIChild, IFSAGUITwinPointObject
    ' Objects of this type are persistent if the variables in this module are persistent.

    Protected Sub New()

    End Sub

    'A reference to the parent object
    Protected m_Parent As FSAGUIElement

    'An X,Y coordinate where a parent can connect to the center of the object
    Protected m_ParentConnectPoint As PointF

    'An X,Y coordinate where a child can connect to the center of the object
    Protected m_ChildConnectPoint As PointF

    ''' <summary>
    ''' Half-width subtracted in GetClick from the distance to the element's axis segment, so any
    ''' target within 16 units of that segment scores zero; it equals the 16 used as the rectangle's
    ''' half-width in Draw.
    ''' </summary>
    Public Const MaxExtent As Single = 16

    ''' <summary>
    ''' Called by Draw before the outline, with the point 16 units from the child connect point
    ''' toward the parent and the child-to-parent angle in radians, so derived classes paint inside
    ''' the 32 by 32 body.
    ''' </summary>
    Public MustOverride Sub InteriorRenderer(ByVal g As Graphics, ByVal CenterPoint As PointF, ByVal Angle As Double)

    ''' <summary>
    ''' Scores the target against three parts: a segment from 8 to 40 units along the
    ''' child-to-parent axis, the parent connect point, and the whole child-to-parent line. It
    ''' returns the smallest distance but labels the hit by a fixed priority; with GetChildOnly only
    ''' the segment is tested.
    ''' </summary>
    Public Overrides Function GetClick(ByVal Target As PointF, Optional ByVal GetChildOnly As Boolean = False) As ClickTarget
        'Copied from Base Point

        Dim Angle As Double = Math.Atan2(m_ParentConnectPoint.Y - m_ChildConnectPoint.Y, m_ParentConnectPoint.X - m_ChildConnectPoint.X)

        Dim ClickPoint As ClickTarget.ClickPoints
        Dim ChildDist As Single
        Dim BodyDist As Single
        Dim ParentDist As Single

        Dim ChildClickPoint As New PointF( _
        m_ChildConnectPoint.X + Math.Cos(Angle) * 40, _
        m_ChildConnectPoint.Y + Math.Sin(Angle) * 40)

        Dim ParentClickPoint As New PointF( _
        m_ChildConnectPoint.X + Math.Cos(Angle) * 8, _
        m_ChildConnectPoint.Y + Math.Sin(Angle) * 8)

        ' A target 20 units to the side of the segment gives 20 - 16 = 4. A NaN result fails the <
        ' 0 test, so it survives the clamp and is handled by the IsNaN checks below.
        ChildDist = GraphicsTools.GetDistanceToLineEdge(ChildClickPoint, ParentClickPoint, Target)
        ChildDist -= MaxExtent
        If ChildDist < 0 Then ChildDist = 0

        If Not GetChildOnly Then
            ParentDist = GraphicsTools.GetDistanceToPoint(Target, m_ParentConnectPoint)
            BodyDist = GraphicsTools.GetDistanceToLine(m_ChildConnectPoint, m_ParentConnectPoint, Target)
        End If

        Dim ClickDist As Single

        If Not GetChildOnly Then
            ' If the segment distance is NaN, only the parent point and the line compete for the
            ' reported distance.
            If Not Single.IsNaN(ChildDist) Then
                ClickDist = ChildDist
                If ParentDist < ClickDist Then ClickDist = ParentDist
            Else
                ClickDist = ParentDist
            End If
            If BodyDist < ClickDist Then ClickDist = BodyDist

        Else
            If Single.IsNaN(ChildDist) Then
                Return New ClickTarget(Me, ClickTarget.ClickPoints.None, Single.NaN)
            Else
                ClickDist = ChildDist
            End If
        End If

        If Not GetChildOnly Then

            Dim MaxDist As Single = ClickTolerance

            ' First match wins, not the closest: with ClickTolerance 5, ChildDist 4 and ParentDist
            ' 1, the hit is ChildConnectPoint while the returned distance is 1. A NaN ChildDist
            ' fails this comparison and falls through to the parent test.
            If MaxDist >= ChildDist Then
                ClickPoint = ClickTarget.ClickPoints.ChildConnectPoint
            ElseIf MaxDist >= ParentDist Then
                ClickPoint = ClickTarget.ClickPoints.ParentConnectPoint
            ElseIf MaxDist >= BodyDist Then
                ClickPoint = ClickTarget.ClickPoints.Body
            Else
                ClickPoint = ClickTarget.ClickPoints.None
            End If

        Else
            If ChildDist <= ClickTolerance Then
                ClickPoint = ClickTarget.ClickPoints.ChildConnectPoint
            Else
                ClickPoint = ClickTarget.ClickPoints.None
            End If
        End If

        Return New ClickTarget(Me, ClickPoint, ClickDist)

    End Function

    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal TargetRect As System.Drawing.RectangleF)

        Dim ChildPen As Pen

        Dim ShowLabel As Boolean

        Dim Brush As Brush
        If m_Selected Then
            ChildPen = New Pen(m_SelectedColor)
            Brush = New SolidBrush(m_SelectedColor)
        Else
            ChildPen = New Pen(m_Color)
            Brush = New SolidBrush(m_Color)
        End If

        ChildPen.DashStyle = Me.DashType

        ChildPen.Width = 2

        Dim ParentZone As Integer
        Dim ChildZone As Integer

        ' Outcodes as in Cohen-Sutherland clipping: bit 8 left of the target, 4 right, 2 above, 1
        ' below; a point inside gets 0.
        If m_ParentConnectPoint.X < TargetRect.Left Then ParentZone = ParentZone Or &H8
        If m_ParentConnectPoint.X > TargetRect.Right Then ParentZone = ParentZone Or &H4
        If m_ParentConnectPoint.Y < TargetRect.Top Then ParentZone = ParentZone Or &H2
        If m_ParentConnectPoint.Y > TargetRect.Bottom Then ParentZone = ParentZone Or &H1

        If m_ChildConnectPoint.X < TargetRect.Left Then ChildZone = ChildZone Or &H8
        If m_ChildConnectPoint.X > TargetRect.Right Then ChildZone = ChildZone Or &H4
        If m_ChildConnectPoint.Y < TargetRect.Top Then ChildZone = ChildZone Or &H2
        If m_ChildConnectPoint.Y > TargetRect.Bottom Then ChildZone = ChildZone Or &H1

        ' A shared bit means both connect points lie beyond the same edge, so the line between
        ' them cannot cross the target. For example, parent X -10 and child X -50 with Left 0 both
        ' carry bit 8, so drawing is skipped after the pen and brush are disposed.
        If (ParentZone And ChildZone) <> 0 Then
            ChildPen.Dispose()
            Brush.Dispose()
            Exit Sub
        End If

        ' Angle points from the child connect point to the parent. Child (0,0) and parent (100,0)
        ' give c1 (0,16), c2 (32,16), c3 (32,-16), c4 (0,-16), BodyNextStart (32,0) and
        ' BodyCenterPoint (16,0): the near edge is centred on the child point.
        Dim Angle As Double = Math.Atan2(m_ParentConnectPoint.Y - m_ChildConnectPoint.Y, m_ParentConnectPoint.X - m_ChildConnectPoint.X)
        Dim c1 As New PointF( _
                            m_ChildConnectPoint.X + Math.Cos(Angle + Math.PI / 2) * 16, _
                            m_ChildConnectPoint.Y + Math.Sin(Angle + Math.PI / 2) * 16)

        Dim c4 As New PointF( _
                   m_ChildConnectPoint.X + Math.Cos(Angle - Math.PI / 2) * 16, _
                   m_ChildConnectPoint.Y + Math.Sin(Angle - Math.PI / 2) * 16)

        Dim c2 As New PointF( _
                     m_ChildConnectPoint.X + Math.Cos(Angle) * 16 * 2 + Math.Cos(Angle + Math.PI / 2) * 16, _
                     m_ChildConnectPoint.Y + Math.Sin(Angle) * 16 * 2 + Math.Sin(Angle + Math.PI / 2) * 16)

        Dim c3 As New PointF( _
            m_ChildConnectPoint.X + Math.Cos(Angle) * 16 * 2 + Math.Cos(Angle - Math.PI / 2) * 16, _
            m_ChildConnectPoint.Y + Math.Sin(Angle) * 16 * 2 + Math.Sin(Angle - Math.PI / 2) * 16)

        Dim BodyNextStart As New PointF(m_ChildConnectPoint.X + Math.Cos(Angle) * 16 * 2, _
                                        m_ChildConnectPoint.Y + Math.Sin(Angle) * 16 * 2)

        Dim BodyCenterPoint As New PointF( _
                                            m_ChildConnectPoint.X + Math.Cos(Angle) * 16, _
                                            m_ChildConnectPoint.Y + Math.Sin(Angle) * 16)

        ' Corners are listed in perimeter order so DrawPolygon outlines the rectangle without
        ' crossing edges.
        Dim AllPoints() As PointF = New PointF() {c1, c2, c3, c4}

        ' The Arrows option puts the container's shared cap at the start of lines drawn with this
        ' pen and creates that cap on first use. The connector is drawn from the parent point, so
        ' the cap lands at the parent end.
        If Container IsNot Nothing AndAlso Container.Options IsNot Nothing Then
            If Container.Options.Contains("Arrows") AndAlso CBool(Container.Options("Arrows")) Then
                If Container.DrawingCap Is Nothing Then Container.SetupDrawingCap()
                ChildPen.StartCap = Drawing2D.LineCap.Custom
                ChildPen.CustomStartCap = Container.DrawingCap
            End If

            If Container.Options.Contains("Labels") AndAlso CBool(Container.Options("Labels")) Then
                ShowLabel = True
            End If

        End If


        ChildPen.DashStyle = Drawing2D.DashStyle.Solid

        ' The interior is drawn first, then the rectangle outline, then the connector from the
        ' parent point to the centre of the far edge, so the outline is drawn over the interior.
        InteriorRenderer(g, BodyCenterPoint, Angle)

        'Child Pen
        g.DrawPolygon(ChildPen, AllPoints)

        'Parent Pen
        g.DrawLine(ChildPen, m_ParentConnectPoint, BodyNextStart)
        ' Elements that are also parents get an 8-unit circle centred on their child connect
        ' point.
        If TypeOf Me Is IFSAGUIParent Then
            g.DrawArc(ChildPen, m_ChildConnectPoint.X - 4, m_ChildConnectPoint.Y - 4, 8, 8, 0, 360)
        End If


        ChildPen.Dispose()

        If ShowLabel Then GraphicsTools.DrawName(Me, Name, Brush, g)

        Brush.Dispose()
    End Sub

    ''' <summary>
    ''' Only the two connect points are tested, so the 32-unit body may extend past the rectangle
    ''' and still count as contained.
    ''' </summary>
    Public Overrides Function IsContainedBy(ByVal TargetRect As System.Drawing.RectangleF) As Boolean
        Return TargetRect.Contains(m_ChildConnectPoint) And TargetRect.Contains(m_ParentConnectPoint)
    End Function

    Protected Overridable ReadOnly Property DashType() As System.Drawing.Drawing2D.DashStyle
        Get
            Return Drawing2D.DashStyle.Solid
        End Get
    End Property

    ''' <summary>
    ''' Uses the same angle as Draw and GetClick, in radians from -π to π; a parent directly below
    ''' the child, with larger Y, gives π/2.
    ''' </summary>
    Public Overridable Function GetOrientation() As Double
        Return Math.Atan2(m_ParentConnectPoint.Y - m_ChildConnectPoint.Y, m_ParentConnectPoint.X - m_ChildConnectPoint.X)
    End Function

#Region "Properties"

    ''' <summary>
    ''' Setting a parent also writes that parent's ChildConnectPoint straight into the
    ''' m_ParentConnectPoint field, bypassing the ParentConnectPoint setter. The parent must
    ''' implement IFSAGUITwinPointObject or the cast throws; setting Nothing leaves the point
    ''' unchanged.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property Parent() As FSAGUIElement Implements IFSAGUIChild.Parent
        Get
            Return m_Parent
        End Get
        Set(ByVal value As FSAGUIElement)
            m_Parent = value

            If m_Parent IsNot Nothing Then m_ParentConnectPoint = CType(m_Parent, IFSAGUITwinPointObject).ChildConnectPoint
        End Set
    End Property

    ''' <summary>
    ''' Unless the container maintains positions, moving this end also moves the parent's child
    ''' connect point, which for a ParentChildRectLineElement moves its other children too. The
    ''' write-back is skipped while the parent is MovingChildren, so a parent pushing its point down
    ''' is not called back by each child.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property ParentConnectPoint() As PointF Implements IFSAGUITwinPointObject.ParentConnectPoint
        Get
            Return m_ParentConnectPoint
        End Get
        Set(ByVal value As PointF)
            If Container IsNot Nothing AndAlso Container.GUIWillMaintainPositions Then
                m_ParentConnectPoint = value
            Else
                If m_Parent IsNot Nothing Then

                    Dim p As IFSAGUITwinPointObject = CType(m_Parent, IFSAGUITwinPointObject)

                    m_ParentConnectPoint = value

                    If Not p.MovingChildren Then p.ChildConnectPoint = value
                Else
                    m_ParentConnectPoint = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both branches only store the value; the override in ParentChildRectLineElement propagates it
    ''' to children.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property ChildConnectPoint() As PointF Implements IFSAGUITwinPointObject.ChildConnectPoint
        Get
            Return m_ChildConnectPoint
        End Get
        Set(ByVal value As PointF)
            If Container IsNot Nothing AndAlso Container.GUIWillMaintainPositions Then
                m_ChildConnectPoint = value
            Else
                m_ChildConnectPoint = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' True only while ParentChildRectLineElement's ChildConnectPoint setter is pushing a point
    ''' into its children.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property MovingChildren() As Boolean Implements IFSAGUITwinPointObject.MovingChildren
        Get
            Return m_MovingChildren
        End Get
    End Property

    Protected m_MovingChildren As Boolean
#End Region

End Class
