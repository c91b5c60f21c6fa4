''' <summary>
''' Exposes an element's child collection, hidden from the property grid.
''' </summary>
Public Interface IFSAGUIParent
    <ComponentModel.Browsable(False)> Property Children() As FSAGUIElementCollection
End Interface
