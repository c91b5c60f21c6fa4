''' <summary>
''' Exposes the points joining an element to its parent and children, plus a read-only
''' MovingChildren flag.
''' </summary>
Public Interface IFSAGUITwinPointObject
    <ComponentModel.Browsable(False)> Property ChildConnectPoint() As PointF
    <ComponentModel.Browsable(False)> ReadOnly Property MovingChildren() As Boolean
    <ComponentModel.Browsable(False)> Property ParentConnectPoint() As PointF
End Interface
