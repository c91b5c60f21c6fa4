Imports System.ComponentModel

''' <summary> Defines a Model module Class 
''' </summary>
''' <remarks> This interface should be used when creating a new Model to be used with MELNEDORSimulator
''' </remarks>
Public MustInherit Class Model
    Implements IFSAModuleClass

    'Standard Information
    <Browsable(False)> Public MustOverride ReadOnly Property About() As String Implements IFSAModuleClass.About
    <Browsable(False)> Public MustOverride ReadOnly Property FriendlyName() As String Implements IFSAModuleClass.FriendlyName
    <Browsable(False)> Public MustOverride ReadOnly Property RequiredModuleInterfaceVersion() As Integer Implements IFSAModuleClass.RequiredModuleInterfaceVersion


    ' Important information the object graph expected at initalize and the acceptible viewer type
    ' ahead of time and the results that can be obtained from the model after running.
    Public MustOverride Function GetValidator(ByVal ObjectGraphType As Type) As Type
    Public MustOverride Function CanProcess(ByVal ObjectGraphType As Type) As Boolean
    Public MustOverride Function CausesIntentionalSideEffects() As Boolean

' ########## MELNEDORSimulator  INTERACTION MEMBERS ###########

Protected MustOverride Sub RunModel(ByVal TargetSystem As FSASystem, ByVal SourceFilename As String, ByRef Output As Object) 'Allows progress reports to sender during run.

Public MustOverride Function GetResultProcessingReader(ByVal TargetSystem As FSASystem, ByVal Results As Object) As System.IO.TextReader

'##### State Changed Code ########
Public Event StateChanged(ByVal Completion As Integer, ByVal Stage As String, ByVal Message As String, ByVal NewLedState As LightStates)
''' <summary>
''' Each overload fills the unused fields with Nothing and LightStates.NoChange, so listeners
''' keep the current LED state.
''' </summary>
Protected Sub ChangeStateDialog(ByVal Completion As Integer)
    RaiseEvent StateChanged(Completion, Nothing, Nothing, LightStates.NoChange)
End Sub
Protected Sub ChangeStateDialog(ByVal Completion As Integer, ByVal Message As String)
    RaiseEvent StateChanged(Completion, Nothing, Message, LightStates.NoChange)
End Sub
Protected Sub ChangeStateDialog(ByVal Completion As Integer, ByVal Stage As String, ByVal Message As String)
    RaiseEvent StateChanged(Completion, Stage, Message, LightStates.NoChange)
End Sub
Protected Sub ChangeLedColor(ByVal NewLedColor As LightStates)
    ' Integer.MinValue as Completion marks an event that only changes the LED. Listeners
    ' should not show it as progress.
    RaiseEvent StateChanged(Integer.MinValue, Nothing, Nothing, NewLedColor)
End Sub


''' <summary> Run the model represented by the derived class
''' </summary>
Public Structure ModelStateReturn
    Private m_Success As Boolean
    Private m_ErrorMessage As String
    Private m_ResultString As String
    Public Property Success() As Boolean 'Detirmines if the run succeded
        Get
            Return m_Success
        End Get
        Set(ByVal value As Boolean)
            m_Success = value
        End Set
    End Property
    Public Property ErrorMessage() As String 'ErrorMessage, if applicible
        Get
            Return m_ErrorMessage
        End Get
        Set(ByVal value As String)
            m_ErrorMessage = value
        End Set
    End Property
    Public Property ResultString() As String 'Detirmines the return value from the execution
        Get
            Return m_ResultString
        End Get
        Set(ByVal value As String)
            m_ResultString = value
        End Set
    End Property
End Structure
Public Function BeginRunModel(ByRef TargetSystem As FSASystem, ByVal Filename As String) As Model.ModelStateReturn
    Dim ReturnValue As New Model.ModelStateReturn
    Dim ModelResult As Object = Nothing
    ' Any exception from RunModel becomes Success False with the exception's message. Nothing
    ' propagates to the caller.
    Try
        RunModel(TargetSystem, Filename, ModelResult)
    Catch ex As Exception
        ReturnValue.ErrorMessage = ex.Message
        ReturnValue.Success = False
        Return ReturnValue
    End Try


    If ModelResult IsNot Nothing Then ReturnValue.ResultString = GenerateOutput(TargetSystem, Filename, ModelResult)
    ReturnValue.Success = True
    Return ReturnValue
End Function
Protected Function GenerateOutput(ByVal TargetSystem As FSASystem, ByVal SourceFilename As String, ByVal ReturnedData As Object) As String
    Dim Output As String = ""
    ChangeStateDialog(0, "Preparing Output Generation Engine", "Setting parameters.")


    ChangeStateDialog(10, "Generating Output", "Loading Output Template")

    ChangeStateDialog(50, "Producing Final HTML Document.")

    ChangeStateDialog(100, "Done Generating Output.")
    Return Output
End Function

    <Browsable(False)> Public ReadOnly Property Reference() As IFSAModuleClass Implements IFSAModuleClass.Reference
        Get
            Return Me
        End Get
    End Property
End Class
