' Stores map elements in a dictionary keyed by string, with AddElement ensuring each one gets a
' key that is not already in use. Keys come from GenerateKey, which joins the current time text
' and a random number. The collection keeps an owning FSASystem and hands it to each element added
' through AddElement.
Option Explicit On 
Option Strict On


<Serializable()> _
Public Class FSAGUIElementCollection
    Inherits DictionaryBase

    <NonSerialized()> Protected m_SystemRandom As New Random()
    Protected m_Container As FSASystem

    ''' <summary>
    ''' Unlike AddElement, this neither checks nor rewrites the key and does not set Container; a
    ''' duplicate key makes the underlying Hashtable throw ArgumentException.
    ''' </summary>
    Public Overridable Sub Add(ByVal Key As String, ByVal Element As FSAGUIElement)
        Me.Dictionary.Add(Key, Element)
    End Sub

    ''' <summary>
    ''' An empty or already-used key is replaced, e.g. an element keyed "A" added twice gets a
    ''' generated key the second time, so callers must use the returned key.
    ''' </summary>
    Public Overridable Function AddElement(ByVal Element As FSAGUIElement) As String
        If Element.Key = "" Then
            Element.Key = GenerateKey()
        Else
            If Me.Dictionary.Contains(Element.Key) = True Then
                Element.Key = GenerateKey()
            End If
        End If

        Me.Dictionary.Add(Element.Key, Element)

        If Not (m_Container Is Nothing) Then Element.Container = m_Container

        Return Element.Key

    End Function

    Public Overridable Sub Remove(ByVal Key As String)
        Me.Dictionary.Remove(Key)
    End Sub

    Public Overridable Function Contains(ByVal Key As String) As Boolean
        Return Me.Dictionary.Contains(Key)
    End Function

    Public Function Values() As ICollection
        Return Me.Dictionary.Values()
    End Function

    Default Public ReadOnly Property Item(ByVal Key As String) As FSAGUIElement
        Get
            Return CType(Me.Dictionary.Item(Key), FSAGUIElement)
        End Get
    End Property

    Public Function GenerateKey() As String
        ' Mono's Random is not serializable, so a deserialized copy (undo buffer) makes a new one.
        If m_SystemRandom Is Nothing Then m_SystemRandom = New Random()
        ' Time text alone can repeat within one clock tick, so the random fraction is appended to
        ' separate keys; both parts use the current culture's formatting.
        Dim builder As New System.Text.StringBuilder(30)
        builder.Append(Now.ToString)
        builder.Append(m_SystemRandom.NextDouble.ToString())
        Return builder.ToString
    End Function

    ''' <summary>
    ''' Setting this does not update the Container of elements already stored.
    ''' </summary>
    Public Property Container(Optional ByVal quiet As Boolean = True) As FSASystem
        Get
            Return m_Container
        End Get
        Set(ByVal Value As FSASystem)
            m_Container = Value
        End Set
    End Property

    Public Sub New(ByVal NewContainer As FSASystem)
        m_Container = NewContainer
    End Sub

End Class
