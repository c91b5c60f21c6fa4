' Holds a routing profile type nested in the QUALEZA system, with XML persistence and validation
' checks, plus two small enums, a growable table of parent/child node records and a doubly linked
' list of GUI element keys. A profile keeps a start element, an end element and a Double_Link_List
' whose nodes store only element keys. The list turns each key back into an element by scanning
' the owning system's element collection, so path validation depends on that collection. Profiles
' are saved as three child tags, then reloaded and registered in the target system's Profile_Data.
' The list has one shared cursor that every traversal, Contains and Intersect moves, so callers
' must reposition it afterwards.
Option Strict Off
Option Explicit On
Partial Public Class QUALEZASystem
    Inherits TELRORIA.FSASystem



#Region "Sub Classes Declarations"
    Partial Public Class Profile
        ''' <summary>
        ''' Owning system; both validators return False while this is Nothing.
        ''' </summary>
        Protected m_container As QUALEZA.QUALEZASystem
        ''' <summary>
        ''' Ordered elements along the profile, held as keys and resolved on each read.
        ''' </summary>
        Protected m_profile_data_list As Double_Link_List
        Protected m_start_element As TELRORIA.FSAGUIElement
        Protected m_end_element As TELRORIA.FSAGUIElement


        ''' <summary>
        ''' Returns True only when both endpoints are set with different keys and a container and
        ''' data list exist, and every node from head to tail resolves to an element whose key is in
        ''' the container's Elements. Any exception is shown in a message box and gives False.
        ''' </summary>
        Public Shared Function Validate_Path(ByRef source As QUALEZA.QUALEZASystem.Profile) As Boolean
            Try
                If source.m_start_element Is Nothing Or source.m_end_element Is Nothing Then
                    Return False
                End If

                If source.m_start_element.Key = source.m_end_element.Key Then
                    Return False
                End If

                If source.m_container Is Nothing = False Then
                    If source.m_profile_data_list Is Nothing Then Return False
                    Dim tmp_element As TELRORIA.FSAGUIElement
                    Dim tmp_link_list As Double_Link_List = source.m_profile_data_list
                    ' The walk starts at head_node and leaves the list cursor on the tail.
                    tmp_link_list.Goto_Head()

                    ' The loop checks every node except the tail, which is checked after the loop.
                    ' With a head and two added nodes, the loop checks the head and the second
                    ' node, and the third is checked after the loop.
                    Do Until tmp_link_list.at_End = True
                        tmp_element = tmp_link_list.Value
                        ' A key missing from the element collection resolves to Nothing and fails
                        ' the path.
                        If tmp_element Is Nothing Then Return False
                        If source.Container.Elements.Contains(tmp_element.Key) = False Then Return False
                        tmp_link_list.Goto_Next()
                    Loop
                    tmp_element = tmp_link_list.Value
                    If source.Container.Elements.Contains(tmp_element.Key) = False Then Return False
                    Return True
                Else
                    Return False
                End If
            Catch ex As System.Exception
                MsgBox(ex.Message)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Checks only that a container is set; endpoints and path data are not examined.
        ''' </summary>
        Public Shared Function Validate_Data(ByRef source As QUALEZA.QUALEZASystem.Profile) As Boolean
            If source.m_container Is Nothing Then
                Return False
            Else
                Return True
            End If

        End Function


        ''' <summary>
        ''' Appends a PROFILE element with NAME, START_ELEMENT and END_ELEMENT children, all created
        ''' from the parent's owner document so they can be attached. Both endpoints must be set
        ''' because their Key is read. The path list is not written, and the result is always True.
        ''' </summary>
        Public Shared Function SaveToXml(ByRef xmlParentElement As System.Xml.XmlElement, ByRef srcProfile As QUALEZA.QUALEZASystem.Profile) As Boolean
            Dim data As System.Xml.XmlElement
            Dim xmlProfileElement As System.Xml.XmlElement = xmlParentElement.OwnerDocument.CreateElement("PROFILE")
            'Object name property
            data = xmlParentElement.OwnerDocument.CreateElement("NAME")
            data.InnerText = srcProfile.Name
            xmlProfileElement.AppendChild(data)
            'start element property
            data = xmlParentElement.OwnerDocument.CreateElement("START_ELEMENT")
            data.InnerText = srcProfile.m_start_element.Key
            xmlProfileElement.AppendChild(data)
            'end element property
            data = xmlParentElement.OwnerDocument.CreateElement("END_ELEMENT")
            data.InnerText = srcProfile.m_end_element.Key
            xmlProfileElement.AppendChild(data)
            'finalize profile element tag
            xmlParentElement.AppendChild(xmlProfileElement)
            Return True
        End Function

        ''' <summary>
        ''' Expects the navigator on a PROFILE element and reads its children by tag name. Unknown
        ''' tags are ignored, missing ones stay empty, and a repeated tag overwrites the earlier
        ''' value. The navigator object is shared with the caller and ends on the last child. With
        ''' no children, Nothing is returned and nothing is registered.
        ''' </summary>
        Public Shared Function LoadFromXml(ByVal xmlIterator As System.Xml.XPath.XPathNavigator, ByRef targetSystem As QUALEZASystem) As QUALEZA.QUALEZASystem.Profile
            Dim nmeProfile As String = ""
            Dim nmeStartElement As String = ""
            Dim nmeEndElement As String = ""

            If xmlIterator.MoveToFirstChild() Then
                Do
                    Select Case xmlIterator.LocalName
                        Case "NAME"
                            nmeProfile = xmlIterator.Value
                        Case "START_ELEMENT"
                            nmeStartElement = xmlIterator.Value
                        Case "END_ELEMENT"
                            nmeEndElement = xmlIterator.Value
                    End Select
                Loop While xmlIterator.MoveToNext()
            Else
                Return Nothing
            End If

            Dim tmpProfile As New QUALEZASystem.Profile(nmeProfile)
            tmpProfile.initialize(nmeStartElement, nmeEndElement, targetSystem)
            ' Each load adds a new entry under a freshly generated key, so loading the same XML
            ' twice registers two profiles.
            targetSystem.Profile_Data.add(tmpProfile, targetSystem.Profile_Data.generatekey())
            Return tmpProfile
        End Function

        ''' <summary>
        ''' Pairs a pen with the graphics path it draws; both start as Nothing.
        ''' </summary>
        Public Class penPathPair
            Private m_pen As System.Drawing.Pen
            Private m_path As System.Drawing.Drawing2D.GraphicsPath

            Public Sub New()
                m_pen = Nothing
                m_path = Nothing
            End Sub

            Public Property Pen() As System.Drawing.Pen
                Get
                    Return m_pen
                End Get
                Set(ByVal Value As System.Drawing.Pen)
                    m_pen = Value
                End Set
            End Property

            Public Property Path() As System.Drawing.Drawing2D.GraphicsPath
                Get
                    Return m_path
                End Get
                Set(ByVal Value As System.Drawing.Drawing2D.GraphicsPath)
                    m_path = Value
                End Set
            End Property

        End Class

    End Class
#End Region

#Region "QUALEZA Enum Declaration"
    ''' <summary>
    ''' Underlying values are Manhole 0, Sewer 1 and Indeterminate 2.
    ''' </summary>
    Public Enum ElementTypes
        Manhole
        Sewer
        Indeterminate
    End Enum

    ''' <summary>
    ''' No is 0 and Yes is 1.
    ''' </summary>
    Public Enum YesNo
        No
        Yes
    End Enum

#End Region

End Class

''' <summary>
''' One node record: its own id, its parent id and child id slots, with -1 marking an unset entry.
''' </summary>
<Serializable()> Public Class parent_child

    Public current_node As Integer = -1
    Public parent_node As Integer = -1
    Public children() As Integer

    Public Sub New(ByVal num_children As Integer)
        ' ReDim takes an upper bound, so New(4) gives five child slots, 0 through 4, each set to
        ' -1.
        ReDim children(num_children)
        For i As Integer = 0 To num_children
            children(i) = -1
        Next
        current_node = -1
        parent_node = -1
    End Sub


End Class

''' <summary>
''' Table of node records looked up by node id rather than by array position.
''' </summary>
<Serializable()> Public Class system_relationship_data
    Public root_nodes() As parent_child
    ''' <summary>
    ''' Count of records stored through the setter, held in slots 0 through size-1.
    ''' </summary>
    Protected size As Integer = 0

    Public Sub New()
        ' Upper bound 10 gives eleven preset slots.
        ReDim root_nodes(10)
        For i As Integer = 0 To 10
            root_nodes(i) = New parent_child(4)
        Next i
    End Sub

    ''' <summary>
    ''' An upper bound of zero or less still allocates two slots.
    ''' </summary>
    Public Sub New(ByVal upper_bound As Integer)
        If upper_bound > 0 Then
            ReDim root_nodes(upper_bound)
        Else
            ReDim root_nodes(1)
        End If
        For i As Integer = 0 To UBound(root_nodes)
            root_nodes(i) = New parent_child(4)
        Next
    End Sub

    Public Sub resize()
        ' The new upper bound is twice the old length, so 11 slots become 23.
        ReDim Preserve Me.root_nodes(2 * Me.root_nodes.Length)
        ' Slots from size onward are refilled with fresh records.
        For i As Integer = Me.size To Me.root_nodes.Length - 1
            Me.root_nodes(i) = New parent_child(4)
        Next i
    End Sub

    ''' <summary>
    ''' Linear scan comparing each record's current_node with the id; returns the slot index or -1.
    ''' </summary>
    Private Function find_root(ByVal root_node As Integer) As Integer
        For i As Integer = 0 To size
            If Me.root_nodes(i).current_node = root_node Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Default property, so data(7) reads or writes the record whose current_node is 7.
    ''' </summary>
    Default Public Property node_data(ByVal root_node As Integer) As parent_child

        Get
            Dim i As Integer = find_root(root_node)
            If i >= 0 Then
                Return Me.root_nodes(i)
            Else
                ' This fallback record is not stored, so changes to it are lost unless it is
                ' assigned back.
                Return New parent_child(4)
            End If
        End Get

        Set(ByVal Value As parent_child)
            Dim i As Integer = find_root(root_node)
            If i >= 0 Then
                Me.root_nodes(i) = Value
            Else
                ' Appends. From the default constructor, size goes from 0 to 1, 1 is below the
                ' length 11 so no resize happens, and the value lands in slot 0.
                Me.size += 1
                While Me.size >= Me.root_nodes.Length
                    resize()
                End While
                Me.root_nodes(Me.size - 1) = Value
            End If
        End Set
    End Property
End Class

<Serializable()> Public Class Double_Link_List
    ''' <summary>
    ''' The head node's fields are on the same line's own comment; m_size counts it, so a new list
    ''' reports 1.
    ''' </summary>
    Private head_node As Double_Link_Node 'Always points to a node created upon initialization that cannot be removed
    Private current_node As Double_Link_Node
    Private m_size As Integer = 0  ' total elements including head
    ''' <summary>
    ''' Values of the system's Elements dictionary, scanned to resolve node keys.
    ''' </summary>
    Private m_collection As ICollection

    Public Sub New(ByRef root_system As TELRORIA.FSASystem)
        ' Head starts with an empty key, which matches an element only if one has an empty key.
        head_node = New Double_Link_Node
        head_node.m_key = ""
        current_node = head_node
        m_size = 1
        m_collection = root_system.Elements.Values
    End Sub

    Public Sub New(ByRef tmp_element As TELRORIA.FSAGUIElement)
        ' The given element becomes the head's key, and its container supplies the lookup
        ' collection.
        head_node = New Double_Link_Node
        head_node.m_key = tmp_element.Key
        current_node = head_node
        m_size = 1
        m_collection = tmp_element.Container.Elements.Values
    End Sub

    ''' <summary>
    ''' Get scans the collection and returns Nothing when the key is gone; Set only rekeys the
    ''' current node.
    ''' </summary>
    Public Property Value() As TELRORIA.FSAGUIElement
        Get
            Return current_node.get_obj(m_collection)
        End Get
        Set(ByVal Value As TELRORIA.FSAGUIElement)
            current_node.m_key = Value.Key
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_size
        End Get
    End Property

    'These functions modify a pointer not the reference

    Public Sub Add_Next(ByRef tmp_element As TELRORIA.FSAGUIElement)
        ' Inserts right after the cursor without moving it; at the tail the new node becomes the
        ' tail.
        Dim tmp_node As New Double_Link_Node
        tmp_node.m_key = tmp_element.Key
        tmp_node.set_prev(current_node)
        If at_End() = False Then
            tmp_node.set_next(current_node.get_next)
            current_node.get_next.set_prev(tmp_node)
        End If
        current_node.set_next(tmp_node)
        m_size += 1
    End Sub

    ''' <summary>
    ''' Inserts before the cursor. On the first node the new node becomes first, ahead of head_node,
    ''' so Goto_Begin and Goto_Head then land on different nodes.
    ''' </summary>
    Public Sub Add_Prev(ByRef tmp_element As TELRORIA.FSAGUIElement)
        Dim tmp_node As New Double_Link_Node
        tmp_node.m_key = tmp_element.Key
        tmp_node.set_next(current_node)
        If at_Begin() = False Then
            tmp_node.set_prev(current_node.get_prev)
            current_node.get_prev.set_next(tmp_node)
        End If
        m_size += 1
        current_node.set_prev(tmp_node)
    End Sub

    Public Sub Goto_Next()
        ' At the tail the cursor stays put, so callers loop on at_End rather than on a count.
        If at_End() = True Then Exit Sub

        current_node = current_node.get_next
    End Sub

    Public Sub Goto_Prev()
        If at_Begin() = True Then Exit Sub

        current_node = current_node.get_prev
    End Sub

    Public Sub Goto_Begin()
        Do Until at_Begin() = True
            Goto_Prev()
        Loop
    End Sub

    ''' <summary>
    ''' Jumps to head_node, which may not be the first node once Add_Prev has run.
    ''' </summary>
    Public Sub Goto_Head()
        current_node = head_node
    End Sub

    Public Sub Goto_End()
        Do Until at_End() = True
            Goto_Next()
        Loop
    End Sub

    Public Sub Remove_Current()
        ' The node is unlinked but keeps its own links, so the at_Begin and at_End checks below
        ' read its old neighbours.
        current_node.m_key = "" 'set key to null to allow garbage collection
        current_node.get_prev.set_next(current_node.get_next)
        current_node.get_next.set_prev(current_node.get_prev)
        Dim tmp_node As Double_Link_Node = current_node
        ' The cursor moves to the previous node if there is one, else to the next node, else to
        ' the head.
        If at_Begin() = False Then
            Goto_Prev()
        ElseIf at_End() = False Then
            Goto_Next()
        Else
            Goto_Head()
        End If
        m_size -= 1
    End Sub

    Public Sub Clear()
        ' Walks from the first node, cutting back links and clearing keys node by node.
        Goto_Begin()
        Do
            If at_Begin() = False Then
                current_node.get_prev.set_next(Nothing)
            End If
            current_node.set_prev(Nothing)
            current_node.m_key = ""         'to allow garbage collection
            If at_End() = True Then
                Exit Do
            Else
                Goto_Next()
            End If
        Loop
        ' A fresh head replaces the old chain, and the cursor moves onto it.
        head_node = New Double_Link_Node
        m_size = 0
        Goto_Head()
    End Sub

    Public Function at_End() As Boolean
        If current_node.get_next Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Identity test against head_node, unlike at_Begin, which tests position.
    ''' </summary>
    Public Function at_Head() As Boolean
        If current_node Is head_node Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function at_Begin() As Boolean
        If current_node.get_prev Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Builds a Visual Basic Collection, in order from the first node to the tail. Unresolved keys
    ''' add Nothing, and the cursor is left on the tail.
    ''' </summary>
    Public Function to_ICollection() As ICollection
        Dim new_collection As New Collection
        Me.Goto_Begin()
        Do
            new_collection.Add(current_node.get_obj(m_collection))
            If at_End() = True Then
                Exit Do
            Else
                Goto_Next()
            End If
        Loop
        Return new_collection
    End Function

    Public Function Contains(ByVal value As Object) As Boolean
        ' The search starts at head_node, so nodes placed before it by Add_Prev are not searched.
        Goto_Head()
        Do
            ' Elements match by their ToString text, not by reference. The cursor is left on the
            ' match or on the tail. A node whose key no longer resolves matches nothing.
            Dim element As TELRORIA.FSAGUIElement = current_node.get_obj(m_collection)
            If element IsNot Nothing AndAlso value.ToString = element.ToString Then
                Return True
            Else
                If at_End() = False Then
                    Goto_Next()
                Else
                    Return False
                End If
            End If
        Loop
    End Function

    ''' <summary>
    ''' Returns True when any element of list1, from its head onward, is found in list2. Both
    ''' cursors move, and list2 is rescanned for every list1 node.
    ''' </summary>
    Public Shared Function Intersect(ByRef list1 As Double_Link_List, ByRef list2 As Double_Link_List) As Boolean
        list1.Goto_Head()
        list2.Goto_Head()
        Do
            If list2.Contains(list1.Value) = True Then
                Return True
            Else
                If list1.at_End = False Then
                    list1.Goto_Next()
                Else
                    Return False
                End If
            End If
        Loop
    End Function


    ''' <summary>
    ''' Stores only an element key; the element itself is looked up each time it is needed.
    ''' </summary>
    <Serializable()> Private Class Double_Link_Node
        Public m_key As String
        Protected m_Next As Double_Link_Node
        Protected m_Prev As Double_Link_Node

        Public Sub New()
            m_key = ""
            m_Next = Nothing
            m_Prev = Nothing
        End Sub

        ''' <summary>
        ''' Returns the first element with a matching key, so every Value read costs a full scan of
        ''' the collection.
        ''' </summary>
        Public Function get_obj(ByRef values As ICollection) As TELRORIA.FSAGUIElement
            For Each si As TELRORIA.FSAGUIElement In values
                If (si.Key = m_key) Then
                    Return si
                End If
            Next
            Return Nothing
        End Function

        Public Function get_next() As Double_Link_Node
            Return m_Next
        End Function

        ''' <summary>
        ''' Returns the node just assigned, allowing calls to be chained.
        ''' </summary>
        Public Function set_next(ByRef Value As Double_Link_Node) As Double_Link_Node
            m_Next = Value
            Return m_Next
        End Function

        Public Function get_prev() As Double_Link_Node
            Return m_Prev
        End Function

        Public Function set_prev(ByRef Value As Double_Link_Node) As Double_Link_Node
            m_Prev = Value
            Return m_Prev
        End Function

    End Class
End Class
