''' <summary>
''' Exposes an element's parent FSAGUIElement, hidden from the property grid.
''' </summary>
Public Interface IFSAGUIChild
    <ComponentModel.Browsable(False)> Property Parent() As FSAGUIElement
End Interface
