' Holds the shared base for map elements that are drawn, hit-tested and edited in a property grid,
' plus the value that describes a mouse hit. Subclasses of FSAGUIElement supply drawing, hit
' testing, rectangle containment, defaults, cloning and comparison, while the base keeps the name,
' key, owning FSASystem, selection flag and colors. GetClick returns a ClickTarget, and
' ClickTarget.CompareTo orders several hits by whether they hit at all, by distance, then by which
' part was hit. Properties tagged with MustRedrawOnChangeAttribute are marked as ones whose change
' affects the drawing.
Option Explicit On 
Option Strict On

Imports System.ComponentModel
Imports System.Reflection
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math

''' <summary>
''' Property-only marker; Inherited lets overriding properties keep it, and AllowMultiple=False
''' allows one per property.
''' </summary>
<Serializable(), _
 AttributeUsage(AttributeTargets.Property, Inherited:=True, AllowMultiple:=False)> _
Public Class MustRedrawOnChangeAttribute
    Inherits System.Attribute
    ''' <summary>
    ''' Starts True and the shown code never changes it, so RedrawOnChange is True wherever the
    ''' attribute is applied.
    ''' </summary>
    Protected m_RedrawOnChange As Boolean = True

    Public Sub New()
        MyBase.New()
    End Sub
    Public ReadOnly Property RedrawOnChange() As Boolean
        Get
            Return m_RedrawOnChange
        End Get
    End Property


End Class

<Serializable()> _
Public MustInherit Class FSAGUIElement

    Protected m_Name As String
    Protected m_Key As String
    Protected m_Container As FSASystem
    Protected m_line_weight As Integer = 2
    Protected m_Selected As Boolean
    ''' <summary>
    ''' Defaults are the system window text color for normal drawing and red for SelectedColor.
    ''' </summary>
    Protected m_Color As System.Drawing.Color = SystemColors.WindowText
    Protected m_SelectedColor As System.Drawing.Color = Color.Red

    <Browsable(False)> _
    Public MustOverride ReadOnly Property AssociatedIcon() As Icon
    <Browsable(False)> _
    Public MustOverride ReadOnly Property FriendlyName() As String

    Public MustOverride Sub Draw(ByVal g As Graphics, ByVal TargetRect As RectangleF)
    Public MustOverride Function GetClick(ByVal Target As PointF, Optional ByVal GetChildOnly As Boolean = False) As ClickTarget
    Public MustOverride Function IsContainedBy(ByVal TargetRect As RectangleF) As Boolean

    Public MustOverride Sub ApplyDefaults()

    Public MustOverride Overloads Function Clone() As FSAGUIElement

    Public MustOverride Overloads Function valEquals(ByRef target As FSAGUIElement, Optional ByVal preModel As Boolean = False) As String()

    Protected Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' MergableProperty(False) keeps Name out of a PropertyGrid showing several selected objects at
    ''' once, since names are per element.
    ''' </summary>
    <MergableProperty(False), Browsable(True), MustRedrawOnChange()> _
    Public Overridable Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Overridable Property Key() As String
        Get
            Return m_Key
        End Get
        Set(ByVal Value As String)
            m_Key = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Overridable Property Container() As FSASystem
        Get
            Return m_Container
        End Get
        Set(ByVal Value As FSASystem)
            m_Container = Value
        End Set
    End Property
    <Browsable(False), MustRedrawOnChange()> _
    Public Overridable Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal Value As Boolean)
            m_Selected = Value
        End Set
    End Property
    ''' <summary>
    ''' Mergable, so one color can be set on several selected elements at once in a PropertyGrid.
    ''' </summary>
    <MergableProperty(True), Category("Appearance"), MustRedrawOnChange(), Browsable(True)> _
    Public Overridable Property Color() As Color
        Get
            Return m_Color
        End Get
        Set(ByVal Value As Color)
            m_Color = Value
        End Set
    End Property

    <MustRedrawOnChange(), Browsable(False)> _
    Public Overridable Property SelectedColor() As Color
        Get
            Return m_SelectedColor
        End Get
        Set(ByVal Value As Color)
            m_SelectedColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: Name "N1" with FriendlyName "Node" gives "N1[Node] ", including the trailing space.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name & "[" & FriendlyName & "] "
    End Function

    ''' <summary>
    ''' Returns the element itself; Browsable(False) hides it from the property grid.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Reference() As FSAGUIElement
        Get
            Return Me
        End Get
    End Property


End Class

''' <summary>
''' Immutable hit record: which element, which part of it and how far from the click.
''' </summary>
<Serializable(), ImmutableObject(True)> _
Public Structure ClickTarget
    Implements IComparable

    Private m_TargetElement As FSAGUIElement
    Private m_TargetPoint As ClickPoints
    Private m_Distance As Single

    Public Sub New(ByVal NewTargetElement As FSAGUIElement, ByVal NewTargetPoint As ClickPoints, ByVal NewDistance As Single)
        m_TargetElement = NewTargetElement
        m_TargetPoint = NewTargetPoint
        m_Distance = NewDistance
    End Sub

    ''' <summary>
    ''' Ranks hits so that a higher result means a better one: any hit beats no hit, a shorter
    ''' distance beats a longer one, and at equal distance a connect point beats the body.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' Anything that is not a ClickTarget is rejected with ArgumentException.
        If GetType(ClickTarget).IsAssignableFrom(Obj.GetType) = False Then
            Throw New ArgumentException("ClickTargets may only be compared against ClickTargets.", "obj")
        Else
            Dim result As CompareResult
            Dim target As ClickTarget
            Try
                target = CType(Obj, ClickTarget)
                ' None means no hit, so two misses are equal and a hit always outranks a miss.
                If Me.m_TargetPoint = ClickPoints.None And target.TargetPoint = ClickPoints.None Then
                    result = CompareResult.Equal
                ElseIf Me.m_TargetPoint <> ClickPoints.None And target.TargetPoint = ClickPoints.None Then
                    result = CompareResult.Bigger
                ElseIf Me.m_TargetPoint = ClickPoints.None And target.TargetPoint <> ClickPoints.None Then
                    result = CompareResult.Smaller
                Else
                    ' Other minus own distance: own 2 against other 5 gives 3, so Sign gives 1 and
                    ' this closer hit ranks Bigger.
                    Dim temp_result As Single = (target.Distance - Me.m_Distance)
                    If temp_result = 0.0! Then
                        ' On an exact distance tie, Body ranks below ParentConnectPoint or
                        ' ChildConnectPoint, so connect points win.
                        If Me.m_TargetPoint = ClickPoints.Body And target.TargetPoint <> ClickPoints.Body Then
                            result = CompareResult.Smaller
                        ElseIf Me.m_TargetPoint <> ClickPoints.Body And target.TargetPoint = ClickPoints.Body Then
                            result = CompareResult.Bigger
                        Else
                            result = CompareResult.Equal
                        End If
                    Else
                        ' Math.Sign returns -1, 0 or 1, which map directly onto Smaller, Equal and
                        ' Bigger.
                        result = CType(Math.Sign(temp_result), CompareResult)
                    End If
                End If

            Finally

            End Try
            Return result

        End If


    End Function

    Public ReadOnly Property Distance() As Single
        Get
            Return m_Distance
        End Get
    End Property


    Public ReadOnly Property TargetElement() As FSAGUIElement
        Get
            Return Me.m_TargetElement
        End Get
    End Property

    Public ReadOnly Property TargetPoint() As ClickPoints
        Get
            Return Me.m_TargetPoint
        End Get
    End Property

    ''' <summary>
    ''' Values follow the IComparable sign convention, so they can be returned as the comparison
    ''' result.
    ''' </summary>
    Private Enum CompareResult As Integer
        Bigger = 1
        Smaller = -1
        Equal = 0
    End Enum

    Public Enum ClickPoints
        None = 0
        ParentConnectPoint = 1
        Body = 2
        ChildConnectPoint = 3
    End Enum

End Structure
