''' <summary>
''' Loads the master module by assembly name, picks its default object graph type, then loads every
''' *.Module.dll in a directory. GetClassesFromModules instantiates matching classes from whichever
''' assemblies are loaded so far. LoadModules must run first because it fills the assembly array,
''' and it calls GetClassesFromModules itself while the array holds only the master assembly.
''' Failures in the master step throw ApplicationException; failures for single files or types are
''' written to standard error and skipped.
''' </summary>
Public Class ModuleManager
    Private ModuleAssemblies() As System.Reflection.Assembly
    Private ModuleAssemblyCount As Integer

    Public Const CurrentModuleInterfaceVersion As Integer = 2

    Private m_DefaultObjectGraph As System.Type

    Public Sub LoadModules(ByVal ModuleDir As String)
        Dim CurrentFile As String

        ' ReDim (0) makes a one-slot array; the master assembly takes index 0, and the count stays
        ' 0 until the master graph checks pass.
        ModuleAssemblyCount = 0

        ReDim ModuleAssemblies(ModuleAssemblyCount)

        Dim LoadedAssembly As System.Reflection.Assembly

        Try
            ModuleAssemblies(ModuleAssemblyCount) = System.Reflection.Assembly.Load("QUALEZA.Module")
        Catch ex As Exception
            Throw New ApplicationException("Failed to load master module.", ex)
        End Try

        Classes = GetClassesFromModules(GetType(TELRORIA.FSASystem))

        If Classes Is Nothing Then
            Throw New ApplicationException("Failed to load master object graph from the master module.")
        End If


        Dim ClassObject As TELRORIA.FSASystem

        ' The first instance whose IsMasterForModule is True wins; an instance that throws is
        ' skipped.
        For Each ClassObject In Classes
            Try
                If ClassObject.IsMasterForModule Then
                    m_DefaultObjectGraph = ClassObject.GetType
                    Exit For
                End If
            Catch ex As Exception

            End Try
        Next

        If m_DefaultObjectGraph Is Nothing Then
            Throw New ApplicationException("Failed to load master object graph from the master module.")
        End If

        ' The chosen type must carry the Serializable flag; the field is cleared before throwing
        ' so DefaultObjectGraph stays Nothing.
        If (m_DefaultObjectGraph.Attributes And Reflection.TypeAttributes.Serializable) <> Reflection.TypeAttributes.Serializable Then
            m_DefaultObjectGraph = Nothing
            Throw New ApplicationException("Failed to load master object graph from the master module.")
        End If


        ModuleAssemblyCount += 1

        For Each CurrentFile In System.IO.Directory.GetFiles(ModuleDir, "*.Module.dll")
            Try
                LoadedAssembly = System.Reflection.Assembly.LoadFrom(CurrentFile)
                ' IndexOf returns the lower bound minus 1, here -1, when the assembly is not in
                ' the array, so an assembly already loaded is not added twice.
                If Array.IndexOf(ModuleAssemblies, LoadedAssembly) = ModuleAssemblies.GetLowerBound(0) - 1 Then 'Don't re-load it

                    ReDim Preserve ModuleAssemblies(ModuleAssemblyCount)
                    ModuleAssemblies(ModuleAssemblyCount) = LoadedAssembly

                    ModuleAssemblyCount += 1
                End If

            Catch ex As Exception
                Try
                    If CurrentFile IsNot Nothing Then System.Console.Error.WriteLine("Failed to load module " & CurrentFile)
                Catch ex2 As Exception
                End Try
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Every public, concrete class with a parameterless constructor that is assignable to
    ''' ClassType is constructed, even one later dropped for a RequiredModuleInterfaceVersion other
    ''' than 2. Returns Nothing, not an empty array, when nothing matches. A type that is not an
    ''' IFSAModuleClass fails the cast and is logged.
    ''' </summary>
    Public Function GetClassesFromModules(ByVal ClassType As System.Type) As IFSAModuleClass()
        Dim Classes() As IFSAModuleClass = Nothing
        Dim CandidateType As System.Type
        Dim i As Integer

        Dim Search As System.Reflection.Assembly

        Dim ClassObject As IFSAModuleClass

        For Each Search In ModuleAssemblies
            Try
                For Each CandidateType In Search.GetExportedTypes

                    Try
                        If ( _
                            CandidateType.IsClass AndAlso _
                            ClassType.IsAssignableFrom(CandidateType) AndAlso _
                            Not CandidateType.IsAbstract AndAlso _
                            CandidateType.GetConstructor(System.Type.EmptyTypes) IsNot Nothing AndAlso _
                            CandidateType.IsPublic) Then
                            ClassObject = CType(Search.CreateInstance(CandidateType.FullName), IFSAModuleClass)

                            If ClassObject.RequiredModuleInterfaceVersion = CurrentModuleInterfaceVersion Then
                                ReDim Preserve Classes(i)
                                Classes(i) = ClassObject
                                i += 1
                            End If
                        End If
                    Catch ex As Exception
                        Try
                            If CandidateType IsNot Nothing Then System.Console.Error.WriteLine("Unable to parse class " & CandidateType.FullName)
                        Catch ex2 As Exception

                        End Try
                    End Try
                Next
            Catch ex As Exception
                Try
                    If Search IsNot Nothing Then System.Console.Error.WriteLine("Unable to parse module assembly " & Search.FullName)
                Catch ex2 As Exception

                End Try
            End Try
        Next

        Return Classes
    End Function

    Public ReadOnly Property DefaultObjectGraph() As System.Type
        Get
            Return m_DefaultObjectGraph
        End Get
    End Property

    Private Classes As IFSAModuleClass()
End Class
