''' <summary>
''' Adds a collection of children to the rectangle-line element, so the element is both a child and
''' a parent. Unless the container maintains positions, moving its child connect point pushes the
''' new point into every child's ParentConnectPoint. MovingChildren is held True during that loop so
''' each child's setter does not write the point back into this element.
''' </summary>
<Serializable()> _
Public MustInherit Class ParentChildRectLineElement
    Inherits ChildRectLineElement
    Implements IFSAGUIParent

    Protected Sub New()

        m_Children = New FSAGUIElementCollection(Nothing)

    End Sub

    Protected m_Children As FSAGUIElementCollection

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property ChildConnectPoint() As System.Drawing.PointF
        Get
            Return MyBase.ChildConnectPoint
        End Get
        Set(ByVal value As System.Drawing.PointF)
            If Container IsNot Nothing AndAlso Container.GUIWillMaintainPositions Then
                m_ChildConnectPoint = value
            Else
                m_ChildConnectPoint = value

                m_MovingChildren = True

                Dim Elem As IFSAGUITwinPointObject
                For Each Elem In m_Children.Values
                    Elem.ParentConnectPoint = value
                Next

                m_MovingChildren = False
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Children() As FSAGUIElementCollection Implements IFSAGUIParent.Children
        Get
            Return m_Children
        End Get
        Set(ByVal value As FSAGUIElementCollection)
            m_Children = value
        End Set
    End Property
End Class
