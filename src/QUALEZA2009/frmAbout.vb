''' <summary>
''' Shows an About dialog that lists the core application and every module class the module manager
''' reports, with each entry's title, version and description. On load the list is filled with one
''' ModuleInfo for the core assembly, then one per IFSAModuleClass instance, and is bound to
''' lstModules. Selecting an entry copies its fields into the labels and text box. SetModuleManager
''' must be called before the form loads, because the load handler reads that field.
''' </summary>
Friend Class frmAbout
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Supplied by the caller through SetModuleManager; the load handler uses it to find module
    ''' classes.
    ''' </summary>
    Private MyModuleManager As ModuleManager

    Private Class ModuleInfo
        Public Title As String
        Public About As String
        Public Version As String
        Public Sub New(ByVal NewTitle As String, ByVal NewAbout As String, ByVal NewVersion As String)
            Title = NewTitle
            About = NewAbout
            Version = NewVersion
        End Sub
        ''' <summary>
        ''' Returns the item itself, so binding ValueMember to this makes SelectedValue the whole
        ''' ModuleInfo.
        ''' </summary>
        Public ReadOnly Property Reference() As ModuleInfo
            Get
                Return Me
            End Get
        End Property
        ''' <summary>
        ''' The list box shows this, because DisplayMember is left empty.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Title
        End Function
    End Class

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim AboutInfo As New ArrayList
        Try
            'Manually add the core module
            Dim AboutText As String = _
                "QualeZa 2009 GUI. A hierarchial node system development engine to generate " & _
                "input files for the QUALEZA math engine. QUALEZA was originally written by " & _
                "Alex Sample. This user interface was designed by Jordan Example, " & _
                "Casey Example, Taylor Sample and Morgan Sample. Written by Jordan Example and " & _
                "Taylor Sample for the Sample Water Authority."

            ' The core entry is added before the module lookup, so it is listed even when no
            ' modules are found or the lookup throws.
            AboutInfo.Add(New ModuleInfo("QualeZa 2009", AboutText, GetVersionString(System.Reflection.Assembly.GetExecutingAssembly.GetName.Version)))

            Dim Modules As IFSAModuleClass() = MyModuleManager.GetClassesFromModules(GetType(IFSAModuleClass))

            ' These exits still run the Finally block, so the list is bound with only the core
            ' entry.
            If Modules Is Nothing Then Exit Sub
            If Modules.Length = 0 Then Exit Sub
            For Each M As IFSAModuleClass In Modules
                AboutInfo.Add(New ModuleInfo(M.FriendlyName, M.About, GetVersionString(M.GetType.Assembly.GetName.Version)))
            Next
        Finally
            ' Binding sits in Finally so whatever entries were collected are shown even if the
            ' lookup fails; an exception still propagates afterwards.
            lstModules.DataSource = AboutInfo
            lstModules.DisplayMember = "" 'Use the ToString method to display the name
            lstModules.ValueMember = "Reference"
        End Try
    End Sub

    Friend Sub SetModuleManager(ByVal NewModuleManager As ModuleManager)
        MyModuleManager = NewModuleManager
    End Sub

    Private Sub lstModules_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstModules.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is selected, for example while the data source is being
        ' bound.
        If lstModules.SelectedIndex < 0 Then Exit Sub
        Dim Item As ModuleInfo = CType(lstModules.SelectedItem, ModuleInfo)
        lblTitle.Text = Item.Title
        lblVersion.Text = "Version: " & Item.Version
        txtAbout.Text = Item.About
    End Sub

    Private Function GetVersionString(ByVal VersionInfo As System.Version) As String
        Return VersionInfo.Major.ToString & "." & VersionInfo.Minor.ToString & "." & _
            VersionInfo.Build.ToString & "." & VersionInfo.Revision.ToString
    End Function

    ''' <summary>
    ''' Runs whichever way the form is closed, so the caller always receives OK.
    ''' </summary>
    Private Sub frmAbout_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        'Let the calling program know that this form has been closed
        MyBase.DialogResult = DialogResult.OK
    End Sub
End Class
