Imports System.ComponentModel

''' <summary>
''' Derived classes call InitalizeValidationErrorArray at the start of Validate, add errors with
''' AddValidationError, and return ValidationErrorArray.
''' </summary>
Public MustInherit Class Validator

    ''' <summary>
    ''' Stays Nothing when no error was added, so callers see Nothing rather than an empty
    ''' array.
    ''' </summary>
    Protected ValidationErrorArray() As ValidationError 'Current array of validation errors, InitilizeValidationErrorArray initalizes this variable.

    ''' <summary> Determines if the Validator can... well, validate something of the given type.
    ''' </summary>
    ''' <remarks> I need this member because a lot of times a specific loader might be bound to a single model, but
    '''           Could be bound to any native simulation engine.  Also, If the validator can only validate a single type of
    '''           model, then this gives the GUI a way to show the user why the particular model wasn't loaded.
    ''' </remarks>
    Public MustOverride Function CanValidate(ByVal ObjectGraphType As Type) As Boolean
''' <summary> Validates the given GuiDesigner as a SWMMSystem and gives a list of validation errors, if any.
''' </summary>
''' <remarks> I wanted to give it the flexibility of not being forced to be used on an XMLModel.GraphElementEditor Object.
'''           For this reason I'm using XMLModel.FSAGUIDesignerObject.  This allows for a user to create a (for example)
'''           drill down Exception Class that validates a whole bunch of Derived class interfaces.  The SWMMSystem.GraphUI Does this,
'''           among a few other important tasks.</remarks>
Public MustOverride Function Validate(ByVal ObjectGraph As FSASystem) As ValidationError()

#Region " Validation Error Handling "

Protected Sub InitalizeValidationErrorArray()
    ' The field survives between calls on the same instance. Skipping this call appends the
    ' new run's errors after the previous run's.
    ValidationErrorArray = Nothing
End Sub

Protected Sub AddValidationError(ByVal NewError As ValidationError)
    If ValidationErrorArray Is Nothing Then
        ' The array grows by one per error. ReDim Preserve to upper bound Length turns 3
        ' elements into 4, and the new error goes in index 3. Each add copies the whole array.
        ReDim ValidationErrorArray(0)
    Else
        ReDim Preserve ValidationErrorArray(ValidationErrorArray.Length)
    End If
    ValidationErrorArray(ValidationErrorArray.Length - 1) = NewError
End Sub

Protected Sub AddValidationError(ByVal TargetElement As FSAGUIElement, ByVal Message As String, ByVal ErrorPriority As ValidationError.PriorityLevels)
    If ValidationErrorArray Is Nothing Then
        ReDim ValidationErrorArray(0)
    Else
        ReDim Preserve ValidationErrorArray(ValidationErrorArray.Length)
    End If
    ValidationErrorArray(ValidationErrorArray.Length - 1) = New ValidationError(TargetElement, Message, ErrorPriority)
End Sub

Protected Sub AddValidationError(ByVal Message As String, ByVal ErrorPriority As ValidationError.PriorityLevels)
    If ValidationErrorArray Is Nothing Then
        ReDim ValidationErrorArray(0)
    Else
        ReDim Preserve ValidationErrorArray(ValidationErrorArray.Length)
    End If
    ValidationErrorArray(ValidationErrorArray.Length - 1) = New ValidationError(Message, ErrorPriority)
End Sub

#End Region

#Region "Validation Event"
''' <summary>
''' ImmutableObject only informs designers. The class is NotInheritable, so its Protected fields
''' are set only in the constructors.
''' </summary>
<ImmutableObject(True)> _
Public NotInheritable Class ValidationError
    Implements IComparable
    Enum PriorityLevels
        Info = 0
        Warning = 1
        [Error] = 2
    End Enum

    Protected m_Element As FSAGUIElement
    Protected m_Message As String
    Protected m_Priority As PriorityLevels

    ''' <summary>
    ''' Priority defaults to Error when omitted.
    ''' </summary>
    Public Sub New(ByVal TargetElement As FSAGUIElement, ByVal ErrorMessage As String, Optional ByVal ErrorPriority As TELRORIA.Validator.ValidationError.PriorityLevels = TELRORIA.Validator.ValidationError.PriorityLevels.Error)
        m_Element = TargetElement
        m_Message = ErrorMessage
        m_Priority = ErrorPriority
    End Sub

    Public Sub New(ByVal ErrorMessage As String, Optional ByVal ErrorPriority As TELRORIA.Validator.ValidationError.PriorityLevels = TELRORIA.Validator.ValidationError.PriorityLevels.Error)
        m_Element = Nothing
        m_Message = ErrorMessage
        m_Priority = ErrorPriority
    End Sub

    Public ReadOnly Property Element() As FSAGUIElement
        Get
            Return m_Element
        End Get
    End Property
    Public ReadOnly Property Message() As String
        Get
            Return m_Message
        End Get
    End Property

    Public ReadOnly Property Priority() As PriorityLevels
        Get
            Return m_Priority
        End Get
    End Property

    Public Overrides Function ToString() As String

        Dim Level As String
        Select Case m_Priority
            Case TELRORIA.Validator.ValidationError.PriorityLevels.Info
                Level = "(Info) "
            Case TELRORIA.Validator.ValidationError.PriorityLevels.Warning
                Level = "(Warning) "
            Case TELRORIA.Validator.ValidationError.PriorityLevels.Error
                Level = "(Error) "
            ' A priority value outside the enum gets no prefix.
            Case Else
                Level = ""
        End Select

        If m_Element Is Nothing Then
            Return Level & "System: " & m_Message
        ElseIf m_Element.Name = "" Then
            Return Level & "Unnamed " & m_Element.FriendlyName & ": " & m_Message
        Else
            Return Level & m_Element.Name & ": " & m_Message
        End If
    End Function
    ''' <summary> Compares another validation error against this one, detirmining the sort order.
    ''' </summary>
    ''' <param name="obj">Object to validate against.</param>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' Nothing fails at obj.GetType with NullReferenceException.
        If GetType(ValidationError).IsAssignableFrom(obj.GetType) = False Then Throw New ArgumentException("You can only compare validationerror objects with each other.")
        Dim TestObject As ValidationError = obj
        ' Orders ascending by priority, Info before Warning before Error, so a plain sort puts
        ' errors last.
        Return Me.Priority.CompareTo(TestObject.Priority)
    End Function
End Class
#End Region
End Class
