' Nested helper types for the main form frmVIS, plus the IDEConstants module of fixed settings.
' MouseState tracks one mouse gesture from its first point to its current position. EditState
' holds the active editing tool and raises StateChanging before each change of tool. The toolbar
' and menu subclasses carry a Type or handler delegates, so a clicked control can be matched to
' what it is linked to. IDEConstants supplies modifier keys, zoom limits, autosave timing, the
' registry path and coordinate extents; Startup reads several of them.
Imports System.Reflection.Assembly
Imports System.Reflection

Imports System.Drawing.Printing
Imports TELRORIA.IO.Base
Imports TELRORIA.IO.ModelIO

Partial Friend Class frmVIS
    Inherits System.Windows.Forms.Form

    Partial Friend Structure MouseState
        Public Property TargetClicked() As ClickTarget
            Get
                Return Me.m_TargetClicked
            End Get
            Set(ByVal Value As ClickTarget)
                Me.m_TargetClicked = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the buttons, keys, points and clicked target to their defaults so the next
        ''' gesture starts fresh. m_PreviousPoint is left as it is.
        ''' </summary>
        Public Sub Reset()
            Me.m_Buttons = MouseButtons.None
            Me.m_ModifierKeys = Keys.None
            Me.m_InitalPoint = Nothing
            Me.m_CurrentPoint = Nothing
            Me.m_TargetClicked = Nothing
        End Sub
        ''' <summary>
        ''' Straight-line distance from the first point to the current point, rounded by CInt. From
        ''' (0,0) to (3,4) gives 5, and from (0,0) to (1,1) gives 1.41, which rounds to 1.
        ''' </summary>
        Public Function GetDistanceMoved() As Integer
            Dim dX, dY As Single
            dX = Me.m_CurrentPoint.X - Me.m_InitalPoint.X
            dY = Me.m_CurrentPoint.Y - Me.m_InitalPoint.Y
            Return CInt(System.Math.Sqrt(dX * dX + dY * dY))
        End Function
        Public Function GetLastPoint() As Point
            Return Me.m_PreviousPoint
        End Function
        Public Sub SetCurrentPoint(ByVal X As Integer, ByVal Y As Integer)
            ' Assigns through the CurrentPoint property rather than the field, so whatever that
            ' property does on assignment also runs.
            Me.CurrentPoint = New Point(X, Y)
        End Sub

    End Structure

    Public Class ElementToolBarButton
        Inherits ToolBarButton
        Protected m_AttachedElementType As Type
        Property AttachedElementType() As Type
            Get
                Return Me.m_AttachedElementType
            End Get
            Set(ByVal Value As Type)
                Me.m_AttachedElementType = Value
            End Set
        End Property

    End Class

    'A menu item that is linked to a model type
    Public Class ModelMenuItem
        Inherits MenuItem
        Protected m_AttachedModelType As Type
        Public Property AttachedModelType() As Type
            Get
                Return Me.m_AttachedModelType
            End Get
            Set(ByVal Value As Type)
                Me.m_AttachedModelType = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keeps ElementClassType set only while State is LineCreateTool. The State setter refuses
    ''' LineCreateTool and clears the type, and only the ElementClassType setter can enter that
    ''' state.
    ''' </summary>
    Friend Class EditState
        Public Enum EditStates
            SelectTool
            PanTool
            LineCreateTool
        End Enum

        Private m_State As EditStates

        Private m_ElementClassType As System.Type

        Public Event StateChanging(ByVal NewState As EditStates, ByVal OldState As EditStates)

        Property State() As EditStates
            Get
                Return Me.m_State
            End Get
            Set(ByVal Value As EditStates)
                If Value = EditStates.LineCreateTool Then _
                Throw New ArgumentException("The state cannot be changed to LineCreateTool by changing the State property. Use ElementType instead.")
                ' StateChanging fires before the field changes, new state first and old state
                ' second, so handlers can still read the old State.
                RaiseEvent StateChanging(Value, Me.m_State)
                Me.m_State = Value

                Me.m_ElementClassType = Nothing
            End Set
        End Property

        Property ElementClassType() As System.Type
            Get
                Return Me.m_ElementClassType
            End Get
            Set(ByVal Value As System.Type)
                If Value Is Nothing Then Throw New ArgumentException("You cannot assign the ElementClassType to nothing. To select the Select tool or Pan tool, use the state property.")

                ' Accepts any type assignable to LineElement or ChildRectLineElement, subclasses
                ' included. Anything else throws without changing the tool.
                If GetType(LineElement).IsAssignableFrom(Value) Or _
                GetType(ChildRectLineElement).IsAssignableFrom(Value) Then

                    Me.m_ElementClassType = Value
                    ' The type is stored before the event fires, so handlers see the new
                    ' ElementClassType while State still reports the old tool.
                    RaiseEvent StateChanging(EditStates.LineCreateTool, Me.m_State)
                    Me.m_State = EditStates.LineCreateTool
                Else
                    Throw New ArgumentException("You cannot set the ElementClassType to anything but a LineElement or a BaseRectElement")
                End If

            End Set
        End Property
    End Class

    ''' <summary>
    ''' Menu item that only stores a tool's visibility and tool handler delegates and a presave
    ''' flag. Whatever reads them acts on them.
    ''' </summary>
    Public NotInheritable Class ToolMenu
        Inherits MenuItem

        Public Sub New()

        End Sub

        Private m_AttachedVisibilityHandler As Extensions.Tool.VisibilityHandler
        Private m_AttachedToolHandler As Extensions.Tool.ToolHandler
        Private m_RequestPresave As Boolean

        Public Property AttachedVisibilityHandler() As Extensions.Tool.VisibilityHandler
            Get
                Return m_AttachedVisibilityHandler
            End Get
            Set(ByVal Value As Extensions.Tool.VisibilityHandler)
                m_AttachedVisibilityHandler = Value
            End Set
        End Property

        Public Property AttachedToolHandler() As Extensions.Tool.ToolHandler
            Get
                Return m_AttachedToolHandler
            End Get
            Set(ByVal Value As Extensions.Tool.ToolHandler)
                m_AttachedToolHandler = Value
            End Set
        End Property

        Public Property RequestPresave() As Boolean
            Get
                Return m_RequestPresave
            End Get
            Set(ByVal Value As Boolean)
                m_RequestPresave = Value
            End Set
        End Property
    End Class

    Public NotInheritable Class ToolGroupMenu
        Inherits MenuItem

        Public Sub New()

        End Sub

        Public Sub New(ByVal NewText As String)
            Me.Text = NewText
        End Sub

    End Class

End Class

Module IDEConstants
    Friend Const PROGRAM_NAME As String = "QUALEZA 2009"
    ''' <summary>
    ''' Shift is shared by multi-select and multi-create. Control is kept for breaking links.
    ''' </summary>
    Friend Const MultiSelectModifierKey As Keys = Keys.Shift
    Friend Const MultiCreateModifierKey As Keys = Keys.Shift
    Friend Const BreakLinkModifierKey As Keys = Keys.Control


    ''' <summary>
    ''' Zoom factor range, symmetric about zero from -4 to 4.
    ''' </summary>
    Friend Const MaxZoomFactor As Double = 4
    Friend Const MinZoomFactor As Double = -4
    Friend Const ZoomFactorBase As Double = 2
    Friend Const WheelDelta As Double = 120
    ''' <summary>
    ''' Converts a mouse-wheel delta to zoom units. One standard notch of 120 gives 120 × 1/120 = 1.
    ''' </summary>
    Friend Const ZoomToWheelFactor As Double = 1 / WheelDelta

    Friend Const AutoSaveFileName As String = "UDS2009.ASF"
    ''' <summary>
    ''' Startup sets the watchdog Interval to MilisecondsPerMinute and passes this value as
    ''' InvervalsPerSave.
    ''' </summary>
    Friend Const AutoSaveFrequency As Integer = 10

    Friend Const MilisecondsPerMinute As Integer = 60000

    ''' <summary>
    ''' Ends with a backslash so a name such as MainForm can be appended directly to form a subkey
    ''' path under the current user's registry hive.
    ''' </summary>
    Friend Const SettingsSubkeyName As String = "Software\ZENDELIX\QualeZa_2009\"

    Friend Const MaximumXExtent As Integer = 100000
    Friend Const MinimumXExtent As Integer = 1
    Friend Const MaximumYExtent As Integer = 100000
    Friend Const MinimumYExtent As Integer = 1

    Friend Const AutoPanBufferWidth As Integer = 10

End Module
