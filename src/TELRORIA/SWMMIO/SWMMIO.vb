Imports System.ComponentModel

Namespace SWMMIO
    ''' <summary> Base Class for an output module for a FSASystem class used by various TELRORIA Applications.
    ''' </summary>
    ''' <remarks> Implementations of an Saver class are expected to implement a data format and a way to interact with said data  via the accessors
    ''' defined in this interface.  Note that a Saver assumes that the object graph it's working on is static and recognized
    ''' at the time of activation.  </remarks>
    Public MustInherit Class Saver
        Implements IComparable   'Make sure that these things can be sorted.
        Implements IFSAModuleClass  'Behave like an installable Module Class

        ''' <summary>
        ''' Same text as Loader.FileHeaderTagString, so the two should be kept in step.
        ''' </summary>
        Public Const FileHeaderTagString As String = "TELRORIA" 'Public tag used by all input Savers & Models to denote an input file.

        <Browsable(False)> Public MustOverride ReadOnly Property FriendlyName() As String Implements IFSAModuleClass.FriendlyName
        <Browsable(False)> Public MustOverride ReadOnly Property RequiredModuleInterfaceVersion() As Integer Implements IFSAModuleClass.RequiredModuleInterfaceVersion
        <Browsable(False)> Public MustOverride ReadOnly Property About() As String Implements IFSAModuleClass.About

        Public MustOverride ReadOnly Property Filter() As String 'The file filter for this output function.  ie: *.inp
        Public MustOverride ReadOnly Property FileExtension() As String 'the extension for this output function.  ie: .inp
        Public MustOverride ReadOnly Property Functionality() As Integer 'Returns how defailed of a save it can perform.. usully returns the FSAGUIElement Count.
        Public MustOverride Function CanSaveType(ByVal TargetType As Type) As Boolean 'Returns whether or not the loader can save the ObjectGraphType provided.  Should be the same "ObjectGraphType," that's passed to the Validator and Operating Engine.

        Public MustOverride Function SaveFSASystem(ByVal FileName As String, ByVal TargetSystem As FSASystem) As Boolean 'Writes input data based on TargetResources to FileName.
        Protected Sub New()

        End Sub
#Region " IComparable "
        ''' <summary> Returns this output function's relative functionality to another.
        ''' </summary>
        ''' <param name="obj"> Object to be compared against </param>
        ''' <returns> Relative value of Function to obj</returns>
        ''' <remarks> This method compares the output function to obj and returns a relative value based
        ''' on how "powerful" this function is compared to the other.  Usually, the power level of the function is based 
        ''' on the number of start options it can manipulate.</remarks>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            ' An obj of Nothing fails at obj.GetType with NullReferenceException, not
            ' ArgumentException. A saver of any derived type passes this check.
            If GetType(Saver).IsAssignableFrom(obj.GetType) = False Then Throw New ArgumentException("Invalid Object Type", "obj")
            Dim Other As Saver = obj
            ' The order is reversed: a saver with higher Functionality compares as smaller, so an
            ' ascending sort lists the most capable first. For example, this 3 against other 5
            ' gives 1.
            If Other.Functionality > Functionality Then
                Return 1
            ElseIf Other.Functionality = Functionality Then
                Return 0
            Else
                Return -1
            End If
        End Function

#End Region
        '' cross interpreting to interface.
        <Browsable(False)> Public ReadOnly Property Reference() As IFSAModuleClass Implements IFSAModuleClass.Reference
            Get
                ' Returns this instance, so code holding only an IFSAModuleClass reaches the
                ' module itself.
                Return Me
            End Get
        End Property

    End Class

    ''' <summary> Base Class for an input module for a FSASystem class used by various TELRORIA Applications.
    ''' </summary>
    ''' <remarks> Implementations of an MELNEDORSystemloader class are expected to implement a data format and a way to interact with said model data via the accessors
    ''' defined in this interface.  Note that a Loader assumes that the object graph it's working on is static and recognized
    ''' at the time of activation.  </remarks>
    Public MustInherit Class Loader
        Implements IComparable   'Make sure that sorting is possible
        Implements IFSAModuleClass  'Conform To IFSAModuleClass Object Framework

        Public Const FileHeaderTagString As String = "TELRORIA" 'Public tag used by all input loaders & Models (and their associated loaders.)

#Region "Variables and Properties"

        '' IMelnedorModuleClass Implementation
        <Browsable(False)> Public MustOverride ReadOnly Property FriendlyName() As String Implements IFSAModuleClass.FriendlyName
        <Browsable(False)> Public MustOverride ReadOnly Property RequiredModuleInterfaceVersion() As Integer Implements IFSAModuleClass.RequiredModuleInterfaceVersion
        <Browsable(False)> Public MustOverride ReadOnly Property About() As String Implements IFSAModuleClass.About

        'call signature and associated type information
        Public Overridable ReadOnly Property AssociatedSaver() As Type
            'If this returns non null, the Saver type returned is required to be in the CURRENT application or you will
            'get obscure error messages.
            Get
                ' Nothing means the loader has no paired saver.
                Return Nothing
            End Get
        End Property
        Public MustOverride ReadOnly Property Filter() As String 'The file filter for this Loader.  ie: *.inp
        Public MustOverride ReadOnly Property Functionality() As Integer 'Detirmines sort order for the Loaders.  Returns 0 for automatic un-ranked position.
        Public MustOverride ReadOnly Property AssociatedObjectGraph() As Type 'Represents the FSASystem.Type derived class that this Loader requests.

#End Region

#Region "Functions"

        ''' <summary> Should only be called after the Validator is called against the return value.  </summary>
        Public MustOverride Function LoadFSASystem(ByVal FileName As String) As FSASystem 'Returns the object graph that's defined in the AssociatedObjectGraph property.
#End Region

#Region "IComparable"
        ''' <summary> Returns this input function's relative functionality to another.
        ''' </summary>
        ''' <param name="obj"> Object to be compared against </param>
        ''' <returns> Relative value of Function to obj</returns>
        ''' <remarks> This method interprets compares the model type  to obj and returns a relative value based
        ''' on how "powerful" this model is compared to the other.</remarks>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            ' As in Saver.CompareTo, Nothing fails with NullReferenceException.
            If GetType(Loader).IsAssignableFrom(obj.GetType) = False Then Throw New ArgumentException("Invalid Object Type", "obj")
            Dim Other As Loader = obj
            ' Same descending order as Saver, but the result carries the difference rather than
            ' just the sign: other 5, this 3 gives 2. Values far apart, such as Integer.MaxValue
            ' and -1, overflow the subtraction.
            Return Other.Functionality - Me.Functionality
        End Function

#End Region

        <Browsable(False)> Public ReadOnly Property Reference() As IFSAModuleClass Implements IFSAModuleClass.Reference
            Get
                Return Me
            End Get
        End Property

    End Class
End Namespace
