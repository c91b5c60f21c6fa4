''' <summary>
''' Marks a class, once and not its subclasses, with a single flag, InheritParentElements, which is
''' set by the constructor and can be changed afterwards; the attribute is serializable.
''' </summary>
<Serializable(), AttributeUsage(AttributeTargets.Class, Inherited:=False, AllowMultiple:=False)> Public Class InheritElementsAttribute
    Inherits Attribute

    Public Sub New(ByVal NewInheritParentElements As Boolean)
        m_InheritParentElements = NewInheritParentElements
    End Sub

    Private m_InheritParentElements As Boolean

    Public Property InheritParentElements() As Boolean
        Get
            Return m_InheritParentElements
        End Get
        Set(ByVal value As Boolean)
            m_InheritParentElements = value
        End Set
    End Property
End Class
