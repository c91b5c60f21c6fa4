' Declares a module base class whose subclasses return, for a given system type, a collection of
' tools, and the Tool type that describes each one. A Tool has a group and subgroup, a display
' name, a presave flag and two delegates: one picks the tool's visibility mode and one runs the
' tool and reports ToolResponseFlags. ToolCollection keeps its tools ordered by Group then
' SubGroup as they are inserted, so callers can walk it group by group.
Imports TELRORIA


Public MustInherit Class ToolProvider
    Implements IFSAModuleClass
    Public MustOverride Function GetTools(ByVal SystemType As System.Type) As Tool.ToolCollection
    Public MustOverride ReadOnly Property About() As String Implements IFSAModuleClass.About
    Public MustOverride ReadOnly Property FriendlyName() As String Implements IFSAModuleClass.FriendlyName
    Public MustOverride ReadOnly Property RequiredModuleInterfaceVersion() As Integer Implements IFSAModuleClass.RequiredModuleInterfaceVersion

    ''' <summary>
    ''' Returns the provider instance itself as the module reference, so the interface needs no
    ''' separate wrapper object.
    ''' </summary>
    Public ReadOnly Property Reference() As IFSAModuleClass Implements IFSAModuleClass.Reference
        Get
            Return Me
        End Get
    End Property
End Class

Public Class Tool
    Private m_Group As String
    Private m_SubGroup As String

    Private m_DisplayHandler As VisibilityHandler
    Private m_ToolFunction As ToolHandler
    Private m_AskForPresave As Boolean
    Private m_FriendlyName As String

    Public Enum ToolVisibilityModes
        VisibleAndEnabled
        VisibleAndDisabled
        Invisible
        Spacer
    End Enum

    ''' <summary>
    ''' Failure is zero, so it means no flag is set; results combine by Or, e.g. Success Or
    ''' ChangedData gives 3.
    ''' </summary>
    <Flags()> Public Enum ToolResponseFlags
        Failure = 0
        Success = 1
        ChangedData = 2
        ChangedSystemPointer = 4
        NeedsToSaveToNewFile = 8
        VerboseResult = 16
    End Enum

    ''' <summary>
    ''' Group and SubGroup stay Nothing here, and String.Compare orders Nothing before any string,
    ''' so such tools sort ahead of every named group in ToolCollection.
    ''' </summary>
    Sub New()
        m_Group = Nothing
        m_SubGroup = Nothing
        m_FriendlyName = ""
        m_DisplayHandler = Nothing
        m_ToolFunction = Nothing
        m_AskForPresave = False
    End Sub


    Sub New(ByVal NewGroup As String, ByVal NewSubGroup As String, ByVal NewFriendlyName As String, ByVal NewAskForPresave As Boolean)
        m_Group = NewGroup
        m_SubGroup = NewSubGroup
        m_FriendlyName = NewFriendlyName
        m_DisplayHandler = Nothing
        m_ToolFunction = Nothing
        m_AskForPresave = NewAskForPresave
    End Sub

    Sub New(ByVal NewGroup As String, ByVal NewSubGroup As String, ByVal NewFriendlyName As String, ByVal NewAskForPresave As Boolean, ByVal NewDisplayHandler As VisibilityHandler, ByVal NewToolFunction As ToolHandler)
        m_Group = NewGroup
        m_SubGroup = NewSubGroup
        m_FriendlyName = NewFriendlyName
        m_DisplayHandler = NewDisplayHandler
        m_ToolFunction = NewToolFunction
        m_AskForPresave = NewAskForPresave
    End Sub

    Public Class ToolCollection
        Inherits System.Collections.CollectionBase

        ''' <summary>
        ''' Nothing is rejected with an exception. The collection sorts itself by
        ''' Group then SubGroup: a tool goes after the ones of its groups already added, so each group
        ''' keeps its tools, separators included, in the order given. The return value is the new index.
        ''' </summary>
        Public Function Add(ByVal Value As Tool) As Integer
            Dim Index As Integer = List.Count
            ' The scan runs backward from the end past every tool that sorts strictly after Value,
            ' so equal keys keep arrival order; e.g. with groups A, A, B, adding A stops at index
            ' 2, before B.
            Do While Index > 0 AndAlso Compare(Item(Index - 1), Value) > 0
                Index -= 1
            Loop
            List.Insert(Index, Value)
            Return Index
        End Function

        Private Shared Function Compare(ByVal A As Tool, ByVal B As Tool) As Integer
            ' Culture-sensitive comparison on Group decides first; SubGroup only breaks ties
            ' between tools in the same group.
            If String.Compare(A.Group, B.Group) <> 0 Then Return String.Compare(A.Group, B.Group)
            Return String.Compare(A.SubGroup, B.SubGroup)
        End Function

        Public Sub Remove(ByVal Value As Tool)
            ' CollectionBase finds the tool by equality and removes its first match, leaving the
            ' other tools in sorted order.
            List.Remove(Value)
        End Sub


        Public Default Property Item(ByVal Index As Integer) As Tool
            Get
                Return CType(List(Index), Tool)
            End Get
            Set(ByVal Value As Tool)
                ' The setter replaces the tool in place without re-sorting, while Add assumes the
                ' list is already ordered by Group and SubGroup.
                List(Index) = Value
            End Set
        End Property


    End Class

    Public Property Group() As String
        Get
            Return m_Group
        End Get
        Set(ByVal Value As String)
            m_Group = Value
        End Set
    End Property

    Public Property SubGroup() As String
        Get
            Return m_SubGroup
        End Get
        Set(ByVal Value As String)
            m_SubGroup = Value
        End Set
    End Property

    Public Property FriendlyName() As String
        Get
            Return m_FriendlyName
        End Get
        Set(ByVal Value As String)
            m_FriendlyName = Value
        End Set
    End Property


    Public Property DisplayHandler() As VisibilityHandler
        Get
            Return m_DisplayHandler
        End Get
        Set(ByVal Value As VisibilityHandler)
            m_DisplayHandler = Value
        End Set
    End Property

    Public Delegate Function VisibilityHandler(ByVal ActiveModuleManager As ModuleManager, ByVal CurrentSystem As FSASystem) As ToolVisibilityModes

    ''' <summary>
    ''' CurrentSystem is passed ByRef, so the handler can replace the caller's system object, not
    ''' only change its contents.
    ''' </summary>
    Public Delegate Function ToolHandler(ByVal ActiveModuleManager As ModuleManager, ByRef CurrentSystem As FSASystem, ByVal SystemFilename As String) As ToolResponseFlags

    Public Property ToolFunction() As ToolHandler
        Get
            Return m_ToolFunction
        End Get
        Set(ByVal Value As ToolHandler)
            m_ToolFunction = Value
        End Set
    End Property

    Public Property AskForPresave() As Boolean
        Get
            Return m_AskForPresave
        End Get
        Set(ByVal Value As Boolean)
            m_AskForPresave = Value
        End Set
    End Property

End Class
