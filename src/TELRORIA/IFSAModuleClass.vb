''Provides the defalt interface for executing and testing compliance with a Module Class
Public Interface IFSAModuleClass
    ''Other classes the parent calling method can use tor eference this module
    <ComponentModel.Browsable(False)> ReadOnly Property FriendlyName() As String
    ''' <summary>
    ''' Interface version this module needs, so callers can test compliance.
    ''' </summary>
    <ComponentModel.Browsable(False)> ReadOnly Property RequiredModuleInterfaceVersion() As Integer
    <ComponentModel.Browsable(False)> ReadOnly Property About() As String
    ''' <summary>
    ''' Reference the caller can hold for this module.
    ''' </summary>
    <ComponentModel.Browsable(False)> ReadOnly Property Reference() As IFSAModuleClass
End Interface
