Imports Serial_Collections
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel


''' <summary>
''' Comprises the basis for an individual subsystem of the FSA
''' </summary>
<Serializable()> Public MustInherit Class FSASystem
    Implements IFSAModuleClass
    'Friending these for serializer performance reasons
    <NonSerialized()> Friend DrawingCap As CustomLineCap
    ''' <summary>
    ''' Options is not serialized either, so settings stored through SetSetting do not survive
    ''' serialization.
    ''' </summary>
    <NonSerialized()> Friend Options As Hashtable

    Public MustOverride Function GetInputPrinter() As System.Type

    <Browsable(False)> Public ReadOnly Property Reference As IFSAModuleClass Implements IFSAModuleClass.Reference
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' DrawingCap is not serialized, so it is Nothing after deserialization and is rebuilt here
    ''' on first use.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property GetDrawingCap() As System.Drawing.Drawing2D.CustomLineCap
        Get
            If DrawingCap Is Nothing Then
                SetupDrawingCap()
            End If
            Return DrawingCap
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public MustOverride ReadOnly Property IsMasterForModule() As Boolean

    <System.ComponentModel.Browsable(False)>
    Public MustOverride ReadOnly Property PreferedLoader() As System.Type

    <System.ComponentModel.Browsable(False)>
    Public MustOverride ReadOnly Property PreferedSaver() As System.Type
    <System.ComponentModel.Browsable(False)>
    Public MustOverride ReadOnly Property FriendlyName() As String Implements IFSAModuleClass.FriendlyName
    <System.ComponentModel.Browsable(False)>
    Public MustOverride ReadOnly Property RequiredModuleInterfaceVersion() As Integer Implements IFSAModuleClass.RequiredModuleInterfaceVersion

    <Browsable(False)> Public MustOverride ReadOnly Property [About]() As String Implements IFSAModuleClass.About

    Public Sub SetSetting(Name As String, Value As Object)
        If Options Is Nothing Then Options = New Hashtable

        Options(Name) = Value

    End Sub

    ''' <summary>
    ''' Returns Nothing both for a missing name and for a name stored with Nothing, so the two
    ''' cannot be told apart.
    ''' </summary>
    <Browsable(False)> Default Public ReadOnly Property GetOption(item As String) As Object
        Get
            If Options IsNot Nothing Then
                If Options.Contains(item) Then
                    Return Options(item)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    Protected m_Name As String
    ''' <summary>
    ''' Contains a list of elements in the system
    ''' </summary>
    Protected m_Elements As FSAGUIElementCollection
    Protected m_BackgroundColor As Color
    Protected m_GUIWillMaintainPositions As Boolean
    Protected m_ScaleMultiplier As Single
    Protected m_PanFactor As PointF
    Protected m_CopyBuffer As Serial_Collection(Of FSAGUIElement)
    Protected m_ccpSize As RectangleF
    Protected m_image_list As Image_Subsystem

    Public Sub New()
        m_image_list = New Image_Subsystem(Me, 9)
        ' A system starts unzoomed: Draw and the ScalePointTo functions divide by this.
        m_ScaleMultiplier = 1
    End Sub

    <System.ComponentModel.Browsable(True)> _
    Public Overridable Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property Elements As FSAGUIElementCollection
        Get
            Return m_Elements
        End Get
        Set(value As FSAGUIElementCollection)
            m_Elements = value
            ' The collection gets a back-reference to this system, so assigning Nothing throws
            ' here.
            m_Elements.Container = Me
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the scaling multiplier used when the control is drawn on.
    ''' </summary>
    ''' <returns>A float value for the ScaleMultiplier</returns>
    <System.ComponentModel.Browsable(False)> _
    <MustRedrawOnChange()>
    Public Overridable Property ScaleMultiplier() As Single
        Get
            Return m_ScaleMultiplier
        End Get
        Set(value As Single)
            m_ScaleMultiplier = value
        End Set
    End Property

    ''' <summary>
    ''' The distance in x and y the system has been panned
    ''' </summary>
    ''' <value>A PointF value with the x,y values the system is panned</value>
    ''' <returns>A PointF value</returns>
    <Browsable(False), MustRedrawOnChange()> _
    Public Overridable Property PanFactor As PointF
        Get
            Return m_PanFactor
        End Get
        Set(value As PointF)
            m_PanFactor = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if the GUI will be primarilly responsible for maintaining the position of the component.
    ''' </summary>
    ''' <value>A boolean true/false value.</value>
    ''' <remarks><para>If this value is True then the GUI must perform translations for the user based on actions.
    ''' If this value is False then no translations will be done by the GUI.</para>
    ''' <para>For example, in the case of a slider, this value is true and the slider widget will change positions
    ''' to keep up with a more nested component.  If it is set to false (not using the convient slider widget)
    ''' the slider has to be moved manually by the user.</para></remarks>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property GUIWillMaintainPositions() As Boolean
        Get
            Return m_GUIWillMaintainPositions
        End Get
        Set(value As Boolean)
            m_GUIWillMaintainPositions = value
        End Set
    End Property

    ''' <summary>
    ''' The background color of the system
    ''' </summary>
    ''' <value>A System.Drawing.Color value that the system's background will be set to.</value>
    ''' <returns>A System.Drawing.Color value</returns>
    <Browsable(True), MustRedrawOnChange()> _
    Public Overridable Property BackgroundColor() As Color
        Get
            Return m_BackgroundColor
        End Get
        Set(value As Color)
            m_BackgroundColor = value
        End Set
    End Property

    ''' <summary>
    ''' The buffer of the copy/paste buffer
    ''' </summary>
    ''' <value>A Serial_Collection(Of FSAGUIElement) value - The new copy buffer that the system should use as its copy/paste buffer</value>
    ''' <returns>A Serial_Collection(Of FSAGUIElement) from the copy/paste buffer.</returns>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property CopyBuffer() As Serial_Collection(Of FSAGUIElement)
        Get
            Return m_CopyBuffer
        End Get
        Set(value As Serial_Collection(Of FSAGUIElement))
            m_CopyBuffer = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the first click target underneath the cursor.  Ordered by distance from cursor, ascending.
    ''' </summary>
    ''' <param name="Target">A Point that represesents current cursor location.</param>
    ''' <returns>A ClickTarget structure of target information.</returns>
    ''' <param name="GetOnlyChildren">A boolean true/false value.</param>
    Public Overridable Function GetClickTarget(ByVal Target As PointF, Optional ByVal GetOnlyChildren As Boolean = False) As ClickTarget
        'Get a list of click targets by distance
        Dim FSAGUIElement As FSAGUIElement
        Dim NextTarget As ClickTarget
        Dim Targets() As ClickTarget
        Dim iCount As Integer = 0
        ReDim Targets(m_Elements.Count - 1)
        ' With no elements this returns the default NextTarget. The ReDim above to Count - 1 =
        ' -1 gives an empty array and does not throw.
        If m_Elements.Count = 0 Then Return NextTarget
        For Each FSAGUIElement In m_Elements.Values
            Targets(iCount) = FSAGUIElement.GetClick(Target, GetOnlyChildren)
            iCount += 1
        Next
        ' Only the last entry after sorting is used, so the result depends on ClickTarget's
        ' comparison placing the preferred target at the end.
        Array.Sort(Targets)
        If GetOnlyChildren Then
            iCount = Targets.Length - 1
            ' Scans from the end for the nearest entry that hit a child connect point. If none
            ' did, the last entry's element is returned with TargetPoint None, so the caller
            ' gets the element but no connect point.
            Do While iCount >= 0
                If Targets(iCount).TargetPoint = ClickTarget.ClickPoints.ChildConnectPoint Then
                    Return Targets(iCount)
                End If
                iCount -= 1
            Loop
            NextTarget = Targets(Targets.Length - 1)
            Return New ClickTarget(NextTarget.TargetElement, ClickTarget.ClickPoints.None, NextTarget.Distance)
        Else
            Return Targets(Targets.Length - 1)
        End If
    End Function

    ''' <summary>
    ''' Automatically manages the element connections based on proximity.
    ''' </summary>
    Public Overridable Sub RefreshConnections()

        Dim Distance As Single
        Dim NewCheck As Boolean = False
        Dim MinDistance As Single
        Dim ClosestParent As IFSAGUIParent
        Dim FSAGUIChild As IFSAGUIChild
        Dim FSAGUIElement As FSAGUIElement
        Dim ParentElement As FSAGUIElement
        For Each FSAGUIElement In m_Elements.Values
            If GetType(IFSAGUIChild).IsAssignableFrom(FSAGUIElement.GetType) Then
                FSAGUIChild = FSAGUIElement
                ' Existing links are never moved; only unparented children are considered.
                If FSAGUIChild.Parent Is Nothing Then
                    MinDistance = Single.MaxValue
                    ClosestParent = Nothing
                    For Each ParentElement In m_Elements.Values
                        If GetType(IFSAGUIParent).IsAssignableFrom(ParentElement.GetType) Then
                            Dim FSAGUIParent As IFSAGUIParent
                            FSAGUIParent = ParentElement
                            ' Skips an element that is both parent and child, so it cannot
                            ' attach to itself.
                            If FSAGUIParent Is FSAGUIChild Then Continue For
                            Distance = Math.Sqrt((Math.Pow(CType(FSAGUIChild, IFSAGUITwinPointObject).ParentConnectPoint.X - CType(FSAGUIParent, IFSAGUITwinPointObject).ChildConnectPoint.X, 2) + Math.Pow(CType(FSAGUIChild, IFSAGUITwinPointObject).ParentConnectPoint.Y - CType(FSAGUIParent, IFSAGUITwinPointObject).ChildConnectPoint.Y, 2)))
                            If Distance < MinDistance Then
                                MinDistance = Distance
                                ClosestParent = FSAGUIParent
                            End If
                        End If
                    Next
                    ' A child snaps to the nearest parent only when its ParentConnectPoint
                    ' lies within 8 units of that parent's ChildConnectPoint, measured in
                    ' system coordinates. With no candidate parent, MinDistance stays at
                    ' Single.MaxValue, so ClosestParent is never used while it is Nothing.
                    If MinDistance <= MaxConnectDistance Then
                        FSAGUIChild.Parent = ClosestParent
                        ClosestParent.Children.AddElement(FSAGUIChild)
                        NewCheck = True
                    End If
                End If
            End If
        Next
        If NewCheck Then
            ' The links made in the loop above are already in place when this throws, and
            ' nothing here undoes them.
            If IsLoop() Then
                Throw New ElementLoopException
            End If
        End If
    End Sub

    Private Function IsLoop() As Boolean
        Dim FSAGUIElement As FSAGUIElement
        Dim LastLevel As New ArrayList
        Dim ThisLevel As New ArrayList
        Dim NewLevel As Boolean = False
        Dim CheckCollection As New Hashtable
        For Each FSAGUIElement In m_Elements.Values
            ' Hashtable.Add throws if two elements share a Key, so keys must be unique within
            ' the system.
            CheckCollection.Add(FSAGUIElement.Key, FSAGUIElement)
        Next
        ' Roots are parents that have no parent of their own. An unparented child-only element
        ' is dropped from the check because it cannot be part of a chain. Anything left after
        ' the walk was never reached from a root, so it hangs off a cycle.
        For Each FSAGUIElement In m_Elements.Values
            If GetType(IFSAGUIChild).IsAssignableFrom(FSAGUIElement.GetType) And GetType(IFSAGUIParent).IsAssignableFrom(FSAGUIElement.GetType) Then
                Dim ChildItem As IFSAGUIChild
                ChildItem = FSAGUIElement
                If ChildItem.Parent Is Nothing Then
                    ThisLevel.Add(FSAGUIElement)
                    CheckCollection.Remove(FSAGUIElement.Key)
                End If
            Else
                If GetType(IFSAGUIParent).IsAssignableFrom(FSAGUIElement.GetType) And (GetType(IFSAGUIChild).IsAssignableFrom(FSAGUIElement.GetType) = False) Then
                    ThisLevel.Add(FSAGUIElement)
                    CheckCollection.Remove(FSAGUIElement.Key)
                Else
                    If GetType(IFSAGUIChild).IsAssignableFrom(FSAGUIElement.GetType) And (GetType(IFSAGUIParent).IsAssignableFrom(FSAGUIElement.GetType) = False) Then
                        Dim ChildItem As IFSAGUIChild
                        ChildItem = FSAGUIElement
                        If ChildItem.Parent Is Nothing Then
                            CheckCollection.Remove(FSAGUIElement.Key)
                        End If
                    End If
                End If
            End If
        Next
        NewLevel = True
        ' Walks down from the roots one generation per pass, removing each child it reaches.
        ' The walk stops once a pass finds no child that can itself be a parent.
        Do While NewLevel
            NewLevel = False
            LastLevel = ThisLevel
            ThisLevel = New ArrayList
            Dim ParentItem As IFSAGUIParent
            For Each ParentItem In LastLevel
                For Each FSAGUIElement In ParentItem.Children.Values
                    If CheckCollection.ContainsKey(FSAGUIElement.Key) Then
                        CheckCollection.Remove(FSAGUIElement.Key)
                        If TypeOf FSAGUIElement Is IFSAGUIParent Then
                            ThisLevel.Add(FSAGUIElement)
                            NewLevel = True 'Only want to continue if we actually have parents on this level.
                        End If
                    Else
                        ' Reaching a key a second time lands here, for example a child listed
                        ' under two parents, or a root that some parent also lists as a child.
                        ' This is an ApplicationException, not ElementLoopException, so
                        ' handlers for the latter will not see it.
                        Throw New System.ApplicationException("Unexpected Missing element in Loop Check collection.")
                    End If
                Next
            Next
        Loop
        'We're done now.  If there's still elements in the check collection, then we have a loop.
        If CheckCollection.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Thrown by RefreshConnections when new links leave some element unreachable from any
    ''' root.
    ''' </summary>
    Public Class ElementLoopException
        Inherits ApplicationException
    End Class

    ''' <summary>
    ''' Disconnects a referenced parent and it's children, or child and its parent.
    ''' </summary>
    ''' <param name="Element">A FSAGUIElement, which represents what you want to disconnect</param>
    Public Sub DisconnectElement(ByVal Element As FSAGUIElement)
        Dim FSAGUIChild As IFSAGUIChild
        Dim FSAGUIParent As IFSAGUIParent
        Dim q As New Queue
        If GetType(IFSAGUIParent).IsAssignableFrom(Element.GetType) Then
            FSAGUIParent = Element
            If FSAGUIParent.Children Is Nothing = False Then
                ' Children are queued first because removing from Children while enumerating
                ' its Values would break the enumeration.
                For Each FSAGUIChild In FSAGUIParent.Children.Values
                    q.Enqueue(FSAGUIChild)
                    FSAGUIChild = Nothing
                Next
                Do While q.Count <> 0
                    FSAGUIChild = q.Dequeue()
                    FSAGUIParent.Children.Remove(CType(FSAGUIChild, FSAGUIElement).Key)
                    FSAGUIChild.Parent = Nothing
                Loop
            End If
        End If
        ' An element that is both a parent and a child passes both checks, losing its children
        ' and its own parent.
        If GetType(IFSAGUIChild).IsAssignableFrom(Element.GetType) Then
            FSAGUIChild = Element
            If FSAGUIChild.Parent Is Nothing = False Then
                FSAGUIParent = FSAGUIChild.Parent
                FSAGUIParent.Children.Remove(Element.Key)
                FSAGUIChild.Parent = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the system onto the target graphics.
    ''' </summary>
    ''' <param name="g">A System.Drawing.Graphics value, the target graphics to draw the system on.</param>
    ''' <param name="TargetRect">A System.Drawing.Rectangle object, the region to draw the system on the target with.</param>
    ''' <param name="AllowSelected">A Boolean true/false value. If True, then the system is allowed to draw selected elements.</param>
    Public Overridable Sub Draw(ByVal g As Graphics, ByVal TargetRect As Rectangle, Optional ByVal AllowSelected As Boolean = True)
        Dim TargetRectF As RectangleF = New RectangleF(TargetRect.X, TargetRect.Y, TargetRect.Width, TargetRect.Height)
        Dim DrawTime As Long
        Dim BoolSelected As Boolean
        DrawTime = Date.Now.Ticks
        Using bgBrush As New SolidBrush(m_BackgroundColor)
            g.FillRectangle(bgBrush, TargetRect)
        End Using
        Dim FSAGUIElement As FSAGUIElement
        ' Turns the screen rectangle into the visible area in system units. Example: an
        ' 800x600 target at (0,0) with scale 2 and pan (100,50) gives a 400x300 area starting
        ' at (100,50).
        TargetRectF.Width /= m_ScaleMultiplier
        TargetRectF.Height /= m_ScaleMultiplier
        TargetRectF.Offset(m_PanFactor.X, m_PanFactor.Y)

        ' With the default prepend order the translate is applied to points first, so screen =
        ' (p - pan) * scale; ScalePointToSyxtel is the inverse. These transforms stay on g
        ' after the call returns.
        g.ScaleTransform(m_ScaleMultiplier, m_ScaleMultiplier)
        g.TranslateTransform(-m_PanFactor.X, -m_PanFactor.Y)

        ' Background images are drawn before the elements so they sit underneath. image_list
        ' must be set before Draw is called. Is_Visible maps each image onto the screen, so it is
        ' given the screen rectangle.
        image_list.Draw_Images(g, TargetRect)

        For Each FSAGUIElement In m_Elements.Values
            ' With AllowSelected False, each element is drawn unselected and its flag is
            ' restored afterwards, so the call leaves selection state unchanged.
            If AllowSelected = False Then
                BoolSelected = FSAGUIElement.Selected
                FSAGUIElement.Selected = False
            End If
            FSAGUIElement.Draw(g, TargetRectF)
            If AllowSelected = False Then
                FSAGUIElement.Selected = BoolSelected
            End If
        Next
    End Sub

    Friend Sub SetupDrawingCap()
        Dim g As New GraphicsPath(FillMode.Winding)
        ' Two strokes from the tip at (0,0) back to (-2,-5) and (2,-5) form an open arrowhead.
        ' It is passed as the stroke path, with no fill path.
        g.AddLine(0, 0, -2, -5)
        g.AddLine(0, 0, 2, -5)
        DrawingCap = New CustomLineCap(Nothing, g)
    End Sub

    ''' <summary>
    ''' Gets the coordinates of the modules as a RectangleF object.
    ''' </summary>
    ''' <param name="OnlySelectedElements">A Boolean true/false value.  If True, the bounds are calculated only on selected elements.</param>
    ''' <returns>A RectangleF object of the area that contains the elements of the module.</returns>
    Public Overridable Function GetBounds(Optional ByVal OnlySelectedElements As Boolean = False) As RectangleF
        Dim Outline As Region = New Region()
        Dim MinX As Single = Single.MaxValue
        Dim MinY As Single = Single.MaxValue
        Dim MaxX As Single = Single.MinValue
        Dim MaxY As Single = Single.MinValue
        Dim FSAGUIElement As FSAGUIElement
        If m_Elements.Values.Count > 0 Then
            For Each FSAGUIElement In m_Elements.Values
                If OnlySelectedElements = False Or FSAGUIElement.Selected = True Then
                    ' Only LineElement and ChildRectLineElement contribute to the bounds;
                    ' other element types are ignored.
                    If GetType(LineElement).IsAssignableFrom(FSAGUIElement.GetType) Then
                        Dim Line As LineElement = FSAGUIElement
                        MinX = Math.Min(Line.ParentConnectPoint.X, MinX)
                        MinX = Math.Min(Line.ChildConnectPoint.X, MinX)
                        MinY = Math.Min(Line.ParentConnectPoint.Y, MinY)
                        MinY = Math.Min(Line.ChildConnectPoint.Y, MinY)
                        MaxX = Math.Max(Line.ParentConnectPoint.X, MaxX)
                        MaxX = Math.Max(Line.ChildConnectPoint.X, MaxX)
                        MaxY = Math.Max(Line.ParentConnectPoint.Y, MaxY)
                        MaxY = Math.Max(Line.ChildConnectPoint.Y, MaxY)
                    Else
                        If GetType(ChildRectLineElement).IsAssignableFrom(FSAGUIElement.GetType) Then
                            Dim Line As ChildRectLineElement = FSAGUIElement
                            ' The child end is widened 16 units to each side, at right angles
                            ' to the line. Example: parent (0,0) and child (0,10) give Radian
                            ' -π/2, so the side points are (16,10) and (-16,10), and the
                            ' bounds run x -16..16, y 0..10.
                            Dim Radian As Double = Math.Atan2(Line.ParentConnectPoint.Y - Line.ChildConnectPoint.Y, Line.ParentConnectPoint.X - Line.ChildConnectPoint.X)
                            Dim NPoint As PointF
                            NPoint = New PointF(Line.ChildConnectPoint.X + Math.Cos(Radian + (Math.PI / 2)) * (16), Line.ChildConnectPoint.Y + Math.Sin(Radian + (Math.PI / 2)) * 16)
                            Dim APoint As PointF
                            APoint = New PointF(Line.ChildConnectPoint.X - Math.Cos(Radian + (Math.PI / 2)) * (16), Line.ChildConnectPoint.Y - Math.Sin(Radian + (Math.PI / 2)) * 16)
                            MinX = Math.Min(Line.ParentConnectPoint.X, MinX)
                            MinX = Math.Min(NPoint.X, MinX)
                            MinX = Math.Min(APoint.X, MinX)
                            MinY = Math.Min(Line.ParentConnectPoint.Y, MinY)
                            MinY = Math.Min(NPoint.Y, MinY)
                            MinY = Math.Min(APoint.Y, MinY)
                            MaxX = Math.Max(Line.ParentConnectPoint.X, MaxX)
                            MaxX = Math.Max(NPoint.X, MaxX)
                            MaxX = Math.Max(APoint.X, MaxX)
                            MaxY = Math.Max(Line.ParentConnectPoint.Y, MaxY)
                            MaxY = Math.Max(NPoint.Y, MaxY)
                            MaxY = Math.Max(APoint.Y, MaxY)

                        End If
                    End If
                End If
            Next
        End If
        Outline.Dispose()
        ' If nothing contributed, an empty RectangleF at (0,0) is returned instead of the
        ' sentinel extremes.
        If Not (MinX = Single.MaxValue Or MaxX = Single.MinValue Or MinY = Single.MaxValue Or MaxY = Single.MinValue) Then
            Return New RectangleF(MinX, MinY, MaxX - MinX, MaxY - MinY)
        Else
            Return New RectangleF
        End If
    End Function

    ''' <summary>
    ''' Scales the system to fit the bounds of the screen_size parameter.
    ''' </summary>
    ''' <param name="screen_size">The amount of the screen to draw within.</param>
    ''' <param name="only_selected">A true/false value indicating if we only should obey selected for scale.</param>
    Public Sub scale_system(ByVal screen_size As RectangleF, Optional ByVal only_selected As Boolean = False)
        Dim height As Single = Math.Abs(screen_size.Bottom - screen_size.Top)
        Dim width As Single = Math.Abs(screen_size.Right - screen_size.Left)
        Dim ElementBounds As RectangleF = Me.GetBounds(only_selected)
        Dim GUI_Height As Single = Math.Abs(ElementBounds.Bottom - ElementBounds.Top)
        Dim GUI_Width As Single = Math.Abs(ElementBounds.Right - ElementBounds.Left)
        ' The smaller of the two ratios is used so the whole bounds fit in both directions.
        ' Zero-size bounds make the Single division give Infinity rather than throw. Only the
        ' size of screen_size is used, not its position.
        height /= GUI_Height
        width /= GUI_Width
        If height < width Then
            Me.ScaleMultiplier = height
        Else
            Me.ScaleMultiplier = width
        End If
        Dim PanLeft As Single = 1F
        Dim PanTop As Single = 1F
        ' Pans so that about 100 screen pixels of margin sit left of and above the bounds,
        ' falling back to 1 when that would be zero or less. Example: bounds left 500 at scale
        ' 2 gives PanLeft 450.
        If ElementBounds.Left - (100 / Me.m_ScaleMultiplier) > 0 Then
            PanLeft = ElementBounds.Left - (100 / Me.m_ScaleMultiplier)
        End If
        If ElementBounds.Top - (100 / Me.m_ScaleMultiplier) > 0 Then
            PanTop = ElementBounds.Top - (100 / Me.m_ScaleMultiplier)
        End If
        Me.PanFactor = New PointF(PanLeft, PanTop)
    End Sub

    ''' <summary>
    ''' Converts from Screen-space coordinates to syxtel-space using a PointF structure.
    ''' </summary>
    ''' <param name="TargetPoint">A PointF object that represents the screen-space location that the mouse is currently at.</param>
    ''' <returns>A PointF object that represents the location in syxtel-space.</returns>
    Public Function ScalePointToSyxtel(ByVal TargetPoint As PointF) As PointF
        ' Inverse of the transform set in Draw. Example: screen (200,100) at scale 2 with pan
        ' (10,20) gives (110,70).
        Dim aRet As PointF
        aRet.X = TargetPoint.X / m_ScaleMultiplier
        aRet.Y = TargetPoint.Y / m_ScaleMultiplier
        aRet.X += m_PanFactor.X
        aRet.Y += m_PanFactor.Y
        Return aRet
    End Function

    Public Function ScalePointToSyxtel(ByVal TargetPoint As Point) As PointF
        Dim aRet As PointF
        aRet.X = TargetPoint.X / m_ScaleMultiplier
        aRet.Y = TargetPoint.Y / m_ScaleMultiplier
        aRet.X += m_PanFactor.X
        aRet.Y += m_PanFactor.Y
        Return aRet
    End Function

    Public Function ScalePointToSyxtel(ByVal X As Single, ByVal Y As Single) As PointF
        Dim aRet As PointF
        aRet.X = X / m_ScaleMultiplier
        aRet.Y = Y / m_ScaleMultiplier
        aRet.X += m_PanFactor.X
        aRet.Y += m_PanFactor.Y
        Return aRet
    End Function

    ''' <summary>
    ''' Prepares the system for implementing copy/paste functionality.
    ''' </summary>
    Public Overridable Sub CopyElements()
        CopyBuffer = New Serial_Collection(Of FSAGUIElement)
        Dim CopyElement As FSAGUIElement
        Dim CBElement As FSAGUIElement
        ' The selection bounds are saved before cloning. PasteElements uses their top-left
        ' corner as the anchor when more than one element is buffered.
        m_ccpSize = GetBounds(True)
        For Each CopyElement In Me.Elements.Values
            If CopyElement.Selected Then
                CBElement = CopyElement.Clone
                CopyBuffer.add(CBElement)
            End If
        Next
        ' The clones are not added to Elements, so this refresh only relinks elements already
        ' in the system.
        Me.RefreshConnections()
    End Sub

    ''' <summary>
    ''' Prepares the system for implementing cut functionality.
    ''' </summary>
    Public Overridable Sub CutElements()
        CopyBuffer = New Serial_Collection(Of FSAGUIElement)
        Dim TargetElement As FSAGUIElement
        Dim tmpEle As FSAGUIElement
        Dim KeysToRemove As New Collection
        m_ccpSize = GetBounds(True)
        ' Keys are gathered first so that Elements is not modified while it is being
        ' enumerated.
        For Each tmpEle In Me.Elements.Values
            If tmpEle.Selected Then
                KeysToRemove.Add(tmpEle.Key)
            End If
        Next
        For Each el As String In KeysToRemove
            tmpEle = Me.Elements(el)
            If tmpEle Is Nothing = False Then
                ' Disconnecting before cloning and removing leaves no remaining element linked
                ' to the removed one, and the clone is taken from the unlinked state.
                DisconnectElement(tmpEle)
                TargetElement = tmpEle.Clone
                Me.Elements.Remove(tmpEle.Key)
                tmpEle = Nothing
                CopyBuffer.add(TargetElement)
            End If

        Next
        Me.RefreshConnections()
    End Sub

    ''' <summary>
    ''' Pastes the elements currently contained in the copy/paste buffer into the system.
    ''' </summary>
    ''' <param name="tmpCursorPoint">tmpCursorPoint: Contains the last area the cursor was over to paste the system at.</param>
    Public Overridable Sub PasteElements(ByRef tmpCursorPoint As PointF)
        Dim dx As Single
        Dim dy As Single
        'Get the cursor position versus the ccpSize
        Dim AnchorPoint As PointF
        If Not CopyBuffer Is Nothing AndAlso CopyBuffer.Count > 0 Then
            ' A single element is anchored at its own ParentConnectPoint. Several are anchored
            ' at the top-left of the bounds saved by the last copy or cut.
            If CopyBuffer.Count = 1 Then
                AnchorPoint = CType(CopyBuffer.To_IList(0), IFSAGUITwinPointObject).ParentConnectPoint
            Else
                AnchorPoint = New PointF(m_ccpSize.Left, m_ccpSize.Top)
            End If
            ' Every point is shifted by the same offset. Example: anchor (100,50) and cursor
            ' (300,80) give dx 200 and dy 30, so a ParentConnectPoint of (120,60) lands at
            ' (320,90).
            dx = tmpCursorPoint.X - AnchorPoint.X
            dy = tmpCursorPoint.Y - AnchorPoint.Y
            For Each FSAGUIElement As FSAGUIElement In CopyBuffer.Values
                Dim NewEle As FSAGUIElement
                ' The buffer entry is cloned again, so the buffer is kept and repeated pastes
                ' produce separate elements. Each entry must implement IFSAGUITwinPointObject
                ' or the casts throw.
                NewEle = FSAGUIElement.Clone
                NewEle.Selected = True
                Dim tmpPoint As PointF = New PointF()
                tmpPoint.X = (CType(FSAGUIElement, IFSAGUITwinPointObject)).ParentConnectPoint.X + dx
                tmpPoint.Y = (CType(FSAGUIElement, IFSAGUITwinPointObject)).ParentConnectPoint.Y + dy
                CType(NewEle, IFSAGUITwinPointObject).ParentConnectPoint = tmpPoint
                tmpPoint.X = (CType(FSAGUIElement, IFSAGUITwinPointObject)).ChildConnectPoint.X + dx
                tmpPoint.Y = (CType(FSAGUIElement, IFSAGUITwinPointObject)).ChildConnectPoint.Y + dy
                CType(NewEle, IFSAGUITwinPointObject).ChildConnectPoint = tmpPoint
                ' The key returned by AddElement replaces the clone's key. Connections are not
                ' refreshed here.
                NewEle.Key = Me.Elements.AddElement(NewEle)
            Next
        End If
    End Sub

    <System.ComponentModel.Browsable(False)>
    Public Property image_list As Image_Subsystem
        Get
            Return m_image_list
        End Get
        Set(value As Image_Subsystem)
            m_image_list = value
        End Set
    End Property

    Public Function Call_Image_Manager() As Boolean
        Dim ImgMan As Image_Manager = New Image_Manager()
        Dim tmpExc As Exception
        ' The list is copied in, edited in the modal dialog, then copied back. Any exception
        ' along the way makes the function return False.
        Try
            ImgMan.Import_List(m_image_list)
            ImgMan.ShowDialog()
            ImgMan.Export_List(m_image_list)
            ImgMan.Dispose()
            ImgMan = Nothing
            Return True
        Catch tmpExc
            ImgMan.Dispose()
            ImgMan = Nothing
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Holds the background images of one FSASystem, keyed by string, and draws them through the
''' owner's scale and pan.
''' </summary>
<Serializable()> Public Class Image_Subsystem
    Protected m_images As Serial_Collection(Of tagged_image)
    Protected m_max_images As Integer
    Protected m_container As FSASystem
    Public draw_bg_images As Boolean = False
    ''' <summary>
    ''' Creates an instance of the image system for the FSASystem.
    ''' </summary>
    ''' <param name="caller">A pointer to the calling system.</param>
    ''' <param name="max_imgs">The maxiumum number of images that this system should support.</param>
    Public Sub New(ByRef caller As FSASystem, ByVal max_imgs As Integer)
        m_images = New Serial_Collection(Of tagged_image)
        m_max_images = max_imgs
        m_container = caller
        draw_bg_images = False
    End Sub

    ''' <summary>
    ''' Adds an image to the background of the system.
    ''' </summary>
    ''' <param name="image">A reference to the tagged image wrapper type to draw.</param>
    ''' <returns>Returns true if the operation succeeded, false otherwise.</returns>
    Public Function Add(ByVal image As tagged_image) As Boolean
        If m_images Is Nothing Then
            m_images = New Serial_Collection(Of tagged_image)
        End If
        ' At most max_imgs images are held. Example: with max_imgs 5,
        ' adding succeeds while Count is 4 or less, so the list tops out at 5.
        If m_images.Count < m_max_images Then
            Dim new_key As String = image.Key
            Dim key_number As Long
            ' The key must be at least 5 characters with a numeric remainder, or Remove or
            ' CLng throws. On a clash the number is raised and the key rebuilt with the
            ' "tgimg" prefix until it is free. Example: "tgimg3" taken and "tgimg4" free gives
            ' "tgimg4". The caller's image object receives the new key.
            key_number = CLng(new_key.Remove(0, 5))
            While m_images.Contains(new_key)
                key_number += 1
                new_key = "tgimg" + key_number.ToString
            End While
            image.Key = new_key
            m_images.add(image, image.Key)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Removes the given image from the list of images.
    ''' </summary>
    ''' <param name="image">The tagged_image to remove.</param>
    ''' <returns>Return true if the image was removed from the image list, false otherwise.</returns>
    Public Function Remove(ByVal image As tagged_image) As Boolean
        If m_images Is Nothing Then
            Return False
        End If
        If Me.m_images.Contains(image) Then
            ' By its key: removing by value re-keys the other images at random, and then their own
            ' Key no longer finds them.
            m_images.remove(image.Key)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Removes the given image from the list of images.
    ''' </summary>
    ''' <param name="key">The key value of the tagged_image to remove.</param>
    ''' <returns>Return true if the image was removed from the image list, false otherwise.</returns>
    Public Function Remove(ByVal key As String) As Boolean
        If m_images Is Nothing Then
            Return False
        End If
        If Me.m_images.Contains(key) Then
            m_images.remove(key)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clears the background image collection.
    ''' </summary>
    ''' <returns>Returns true if the operation succeded, false otherwise.</returns>
    Public Function Clear() As Boolean
        ' Assumes m_images exists, as the constructor creates it. Unlike Add, Clear and Count
        ' do not recreate it.
        m_images.Clear()
        Return True
    End Function

    ''' <summary>
    ''' Returns a reference to the tagged_image from the collection with the matching key if possible, nothing otherwise.
    ''' </summary>
    ''' <param name="key">A string, the key of the tagged image to find.</param>
    ''' <returns>Returns a tagged_image type, nothing otherwise.</returns>
    Public Function getImageFromKey(key As String) As tagged_image
        If m_images Is Nothing Then
            Return Nothing
        End If
        ' Linear scan over all images, whereas Contains is a key lookup.
        For Each img_i As tagged_image In Me.Values
            If img_i.Key.Equals(key) Then
                Return img_i
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns whether the image list contains a given tagged image.
    ''' </summary>
    ''' <param name="image">A reference to the tagged image to check for.</param>
    ''' <returns>Returns true if the image is in the list, false otherwise.</returns>
    Public Function Contains(ByRef image As tagged_image) As Boolean
        ' Matches by key, not by instance.
        If m_images Is Nothing = False AndAlso m_images.Contains(image.Key) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Updates all images that should be updated in the background image collection.
    ''' </summary>
    Public Sub Update_images()
        Dim img_i As tagged_image 'format shortcut

        If m_images Is Nothing = False Then
            For Each img_i In m_images.Values
                ' Null and disabled entries are skipped.
                If Not img_i Is Nothing AndAlso img_i.Enabled = True Then
                    tagged_image.Update_Image(img_i)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Returns the number of images that are currently stored.
    ''' </summary>
    ''' <value>An integer, the number of images stored for the system.</value>
    Public ReadOnly Property Count As Integer
        Get
            Return m_images.Count
        End Get
    End Property

    ''' <summary>
    ''' The system that this image list belongs to.
    ''' </summary>
    ''' <value>A pointer to the FSASystem that owns this image list.</value>
    Public ReadOnly Property Container As FSASystem
        Get
            Return m_container
        End Get
    End Property

    ''' <summary>
    ''' The maximum allowed images.
    ''' </summary>
    ''' <value>The new maximum number of allowed images.</value>
    Public Property Max_Images As Integer
        Get
            Return m_max_images
        End Get
        Set(ByVal value As Integer)
            m_max_images = value
        End Set
    End Property

    ''' <summary>
    ''' The values stored within the serial collection handling.
    ''' </summary>
    ''' <value>Returns the serial collection of images stored internally.</value>
    Public ReadOnly Property Values As System.Collections.ICollection
        Get
            Return m_images.Values()
        End Get
    End Property

    ''' <summary>
    ''' Draws all visible images for the system.
    ''' </summary>
    ''' <returns>Return false if the operation failed in any way, true otherwise.</returns>
    ''' <remarks><para>
    ''' This function draws ONLY background images.  It gets it's true and dim in events from the containers, as
    ''' well as the images themselves in order to make the determination as to whether or not to draw the images on
    ''' the container.
    ''' </para></remarks>
    Public Function Draw_Images(ByRef target_graphics As System.Drawing.Graphics, ByRef visible_area As Rectangle) As Boolean

        Try
            Dim bmp_name As String = Nothing
            Dim opf_dlg As System.Windows.Forms.OpenFileDialog = Nothing
            Dim img_i As tagged_image

            ' Nothing is drawn until draw_bg_images is set, and the constructor leaves it
            ' False.
            If draw_bg_images = True Then
                If Not m_images Is Nothing Then
                    For Each img_i In m_images.Values

                        ' Visibility is judged with the owning system's current scale and pan,
                        ' so m_container must be set.
                        If img_i.Enabled = True AndAlso tagged_image.Is_Visible(img_i, visible_area, m_container.ScaleMultiplier, m_container.PanFactor) = True Then
                            tagged_image.Draw_Image(img_i, target_graphics, visible_area, Me.m_container.ScaleMultiplier)
                        End If
                    Next
                End If
            End If

            ' Any failure while drawing is swallowed and reported only through a False return.
            Return True
        Catch exc As Exception
            Return False
        End Try
    End Function
End Class
