' Plugs a set of menu tools into the TELRORIA host for systems that are QUALEZASystem instances.
' GetTools builds the tool list, and each tool pairs a menu caption with a visibility callback and
' a handler. The host later calls a handler with the module manager, the current system passed
' ByRef, and the system's file name. The handlers search for and select elements, rescale the
' drawing, open option and validation dialogs, run or report the model, and rename elements. Each
' handler answers through ToolResponseFlags and adds ChangedData only on paths where it has
' altered the system.
Imports TELRORIA
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Serial_Collections
Imports QUALEZA
Imports TELRORIA.Extensions

''' <summary>
''' Handlers are instance methods bound through AddressOf and share no fields, so no state carries
''' between calls; the two options dialogs keep their results in shared arrays on QUALEZA_Constants
''' instead.
''' </summary>
Public Class QUALEZATools
    Inherits TELRORIA.Extensions.ToolProvider

    Public Overrides ReadOnly Property About() As String
        Get
            Return "A toolset for the QUALEZA Module. Written by Alex Sample."
        End Get
    End Property

    Public Overrides ReadOnly Property FriendlyName() As String
        Get
            Return "QUALEZA Tools"
        End Get
    End Property

    ''' <summary>
    ''' Any type not assignable to QUALEZASystem gets Nothing, so this provider offers no tools for
    ''' it, while subclasses of QUALEZASystem do get them. Each tool is built from the "Tools" menu,
    ''' a submenu ("Find", "Options" or none), a caption, a Boolean, a visibility callback and a
    ''' handler.
    ''' </summary>
    Public Overrides Function GetTools(ByVal SystemType As System.Type) As Tool.ToolCollection
        If GetType(QUALEZA.QUALEZASystem).IsAssignableFrom(SystemType) Then
            Dim tc As New Tool.ToolCollection
            Dim t As Tool


            t = New Tool("Tools", "Find", "Downstream Element Number...", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf get_by_parent))
            tc.Add(t)
            t = New Tool("Tools", "Find", "Element Number...", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf get_by_number))
            tc.Add(t)

            t = New Tool("Tools", "Find", "Name..", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf get_by_name))
            tc.Add(t)

            t = New Tool("Tools", "Find", "Select By Color...", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf SelectColor))
            tc.Add(t)

            t = New Tool("Tools", "Options", "Advanced Save/Load Options...", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf call_adv_save))
            tc.Add(t)
            t = New Tool("Tools", "Options", "Advanced Model Options...", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf call_adv_model))
            tc.Add(t)
            t = New Tool("Tools", "Options", "Defaults Wizard...", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf call_default_mgr))
            tc.Add(t)

            t = New Tool("Tools", "", "Pan/Zoom to Fit", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf ZoomToFit))
            tc.Add(t)
            t = New Tool("Tools", "", "Rearrange Elements into Hierarchical Tree", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf ResetGraphics))
            tc.Add(t)
            t = New Tool("Tools", "", "Validate System", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf call_dynamic_validator))
            tc.Add(t)
            t = New Tool("Tools", "", "List Validation Errors", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf Validate_tool))
            tc.Add(t)

            ' The divider entry uses the spacer callback and has no handler to run.
            t = New Tool("Tools", "", "----------------------------------------", False, New Tool.VisibilityHandler(AddressOf spacer), Nothing)
            tc.Add(t)
            t = New Tool("Tools", "", "Reset Selected Sewer Names", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf resetElementNames))
            tc.Add(t)
            t = New Tool("Tools", "", "Draw Sewer Profile", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf call_dynamic_profiler))
            tc.Add(t)
            t = New Tool("Tools", "", "Generate QualeZa Report", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf Generate_Report))
            tc.Add(t)

            t = New Tool("Tools", "", "Write Model Results to Property Grid...", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf commit_model_results))
            tc.Add(t)
            t = New Tool("Tools", "", "Undo Model Changes to Property grid...", False, New Tool.VisibilityHandler(AddressOf visible), New Tool.ToolHandler(AddressOf revert_model_results))
            tc.Add(t)
            Return tc
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Ignores both arguments, so every tool that uses it is shown and enabled whatever module or
    ''' system is active.
    ''' </summary>
    Function visible(ByVal ActiveModuleManager As ModuleManager, ByVal CurrentSystem As FSASystem) As Tool.ToolVisibilityModes
        Return Tool.ToolVisibilityModes.VisibleAndEnabled
    End Function
    Function spacer(ByVal ActiveModuleManager As ModuleManager, ByVal CurrentSystem As FSASystem) As Tool.ToolVisibilityModes
        Return Tool.ToolVisibilityModes.Spacer
    End Function

    Public Overrides ReadOnly Property RequiredModuleInterfaceVersion() As Integer
        Get
            Return 2
        End Get
    End Property
#Region "Tools Tools"

    ''' <summary>
    ''' Asks for a number and an element type, then selects each element whose sewer number, manhole
    ''' number, or either one matches. Elements that don't match keep whatever selection they
    ''' already had. The For Each loop types every element as ManholeSewer.
    ''' </summary>
    Public Function get_by_number(ByVal ActiveModuleManager As ModuleManager, ByRef Current_System As FSASystem, ByVal SystemFilename As String) As Tool.ToolResponseFlags
        ' This is an implicit narrowing cast that throws if the system is not a QUALEZASystem.
        ' GetTools only offers these tools for QUALEZASystem types.
        Dim currentsystem As QUALEZA.QUALEZASystem = Current_System
        Dim w As QUALEZA.QUALEZASystem.ManholeSewer
        Dim type As QUALEZA.QUALEZASystem.ElementTypes = QUALEZA.QUALEZASystem.ElementTypes.Sewer
        Dim elem_num As Integer = 1
        Dim any_select As Boolean = False
        ' The dialog opens with 1 and Sewer as its defaults, and its chosen values are read back
        ' only after OK.
        Dim frm As New frm_num_srch(elem_num, "Find Element by Number", QUALEZA.QUALEZASystem.ElementTypes.Sewer)
        Dim result As DialogResult = frm.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then
            elem_num = frm.elem_num
            type = frm.type
            frm.Dispose()
            frm = Nothing
            For Each w In currentsystem.Elements.Values()
                If type = QUALEZASystem.ElementTypes.Sewer Then
                    If w.SewerNumber = elem_num Then
                        w.Selected = True
                        any_select = True
                    End If
                ElseIf type = QUALEZASystem.ElementTypes.Manhole Then
                    If w.ManholeNumber = elem_num Then
                        w.Selected = True
                        any_select = True
                    End If
                Else
                    ' Any type other than Sewer or Manhole accepts either number. For example,
                    ' number 5 selects an element with manhole 5 and sewer 8, and also one with
                    ' manhole 2 and sewer 5.
                    If w.ManholeNumber = elem_num Or w.SewerNumber = elem_num Then
                        w.Selected = True
                        any_select = True
                    End If
                End If

            Next
        Else
            ' Cancel disposes the form and returns Success without touching the selection or the
            ' view.
            frm.Dispose()
            frm = Nothing
            Return Tool.ToolResponseFlags.Success
        End If
        If any_select = True Then
            'scale to fit
            Dim newframe As New RectangleF(0, 0, Screen.PrimaryScreen.WorkingArea.Height * 0.75, Screen.PrimaryScreen.WorkingArea.Height * 0.75)
            currentsystem.scale_system(newframe, True)
        Else
            MsgBox("Could Not Find element " & elem_num.ToString)
        End If
        Return Tool.ToolResponseFlags.Success
    End Function

    ''' <summary>
    ''' Looks only at elements whose Parent is exactly a ManholeSewer. Sewer compares the element's
    ''' own sewer number, Manhole compares the parent's manhole number, and Indeterminate accepts
    ''' either. Any other type selects nothing. As in get_by_number, existing selections are kept.
    ''' </summary>
    Public Function get_by_parent(ByVal ActiveModuleManager As ModuleManager, ByRef Current_System As FSASystem, ByVal SystemFilename As String) As Tool.ToolResponseFlags
        Dim currentsystem As QUALEZA.QUALEZASystem = Current_System
        Dim w, parent_element As QUALEZA.QUALEZASystem.ManholeSewer
        Dim type As QUALEZA.QUALEZASystem.ElementTypes = QUALEZA.QUALEZASystem.ElementTypes.Sewer
        Dim elem_num As Integer = 1
        Dim any_select As Boolean = False
        Dim frm As New frm_num_srch(elem_num, "Find Element By Parent Number", QUALEZA.QUALEZASystem.ElementTypes.Sewer)
        Dim result As DialogResult = frm.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then
            elem_num = frm.elem_num
            type = frm.type
            frm.Dispose()
            frm = Nothing
            For Each w In currentsystem.Elements.Values()
                If Not w.Parent Is Nothing Then
                    ' GetType with Is compares exact runtime types, so a parent whose type is a
                    ' subclass of ManholeSewer is skipped.
                    If w.Parent.GetType Is GetType(QUALEZA.QUALEZASystem.ManholeSewer) Then
                        parent_element = w.Parent
                        If type = QUALEZASystem.ElementTypes.Sewer Then
                            If w.SewerNumber = elem_num Then
                                w.Selected = True
                                any_select = True
                            End If
                        ElseIf type = QUALEZASystem.ElementTypes.Manhole Then
                            ' For example, entering manhole 12 selects every element whose parent
                            ' has manhole number 12.
                            If parent_element.ManholeNumber = elem_num Then
                                w.Selected = True
                                any_select = True
                            End If
                        ElseIf type = QUALEZASystem.ElementTypes.Indeterminate Then
                            If parent_element.ManholeNumber = elem_num Or w.SewerNumber = elem_num Then
                                w.Selected = True
                                any_select = True
                            End If
                        End If
                    End If
                End If
            Next
        Else
            frm.Dispose()
            frm = Nothing
            Return Tool.ToolResponseFlags.Success
        End If
        If any_select = True Then
            'scale to fit
            Dim newframe As New RectangleF(0, 0, Screen.PrimaryScreen.WorkingArea.Height * 0.75, Screen.PrimaryScreen.WorkingArea.Height * 0.75)
            currentsystem.scale_system(newframe, True)
        Else
            MsgBox("Could Not Find element " & elem_num.ToString)
        End If
        Return Tool.ToolResponseFlags.Success
    End Function

    ''' <summary>
    ''' Selects elements whose name starts or ends with the typed text and deselects the rest, so
    ''' the result replaces any earlier selection. An empty entry, which InputBox also returns on
    ''' Cancel, changes nothing.
    ''' </summary>
    Public Function get_by_name(ByVal ActiveModuleManager As ModuleManager, ByRef Current_System As FSASystem, ByVal SystemFilename As String) As Tool.ToolResponseFlags
        Dim currentsystem As QUALEZA.QUALEZASystem = Current_System
        Dim w As FSAGUIElement
        Dim s, query As String
        Dim any_select As Boolean = False
        query = InputBox("Enter Element Name: ")
        If query <> "" Then
            For Each w In currentsystem.Elements.Values()
                ' The CType to ManholeSewer expects every element in the collection to be of that
                ' type.
                s = CType(w, QUALEZA.QUALEZASystem.ManholeSewer).Name
                ' Or evaluates both sides, and both tests are case-sensitive. For example, "MH"
                ' matches both "MH12" and "Trunk MH".
                If s.StartsWith(query) Or w.Name.EndsWith(query) Then
                    w.Selected = True
                    any_select = True
                Else
                    w.Selected = False
                End If
            Next
            If any_select = True Then
                'scale to fit
                Dim newframe As New RectangleF(0, 0, Screen.PrimaryScreen.WorkingArea.Height * 0.75, Screen.PrimaryScreen.WorkingArea.Height * 0.75)
                currentsystem.scale_system(newframe, True)
            Else
                MsgBox("The Specified name was not found")
            End If
        End If
        Return Tool.ToolResponseFlags.Success
    End Function

    ''' <summary>
    ''' Rescales the whole drawing without changing the selection, passing False where the search
    ''' tools pass True.
    ''' </summary>
    Public Function ZoomToFit(ByVal ActiveModuleManager As ModuleManager, ByRef Current_System As FSASystem, ByVal SystemFilename As String) As Tool.ToolResponseFlags
        Dim currentsystem As QUALEZA.QUALEZASystem = Current_System
        Dim newframe As New RectangleF(0, 0, Screen.PrimaryScreen.WorkingArea.Height * 0.75, Screen.PrimaryScreen.WorkingArea.Height * 0.75)
        currentsystem.scale_system(newframe, False)
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Acts only after Yes, and adds ChangedData because element positions are overwritten.
    ''' Answering No returns plain Success.
    ''' </summary>
    Public Function ResetGraphics(ByVal ActiveModuleManager As ModuleManager, ByRef Current_System As FSASystem, ByVal SystemFilename As String) As Tool.ToolResponseFlags
        Dim msg As String = "WARNING: Continuing will rearrange all elements into a tree based on element hierarchy, with the most downstream manhole in the upper left. " & _
                "Icon position data will be overwritten. This can only be undone by restoring a checkpoint or by opening an unmodified version. " & _
                "Would you like to continue?"
        If MsgBox(msg, MsgBoxStyle.YesNo, "Move Elements") = MsgBoxResult.Yes Then
            Dim currentsystem As QUALEZA.QUALEZASystem = Current_System
            Dim newframe As New RectangleF(0, 0, Screen.PrimaryScreen.WorkingArea.Height * 0.75, Screen.PrimaryScreen.WorkingArea.Height * 0.75)
            ' Layout comes before scaling so that scale_system fits the newly generated positions.
            currentsystem.generate_graphics()
            currentsystem.scale_system(newframe, False)
            Return Tool.ToolResponseFlags.Success Or Tool.ToolResponseFlags.ChangedData
        End If
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Works with any FSASystem, but only rescales when the system is a QUALEZASystem. Cancel
    ''' leaves the selection unchanged.
    ''' </summary>
    Public Function SelectColor(ByVal ActiveModuleManager As ModuleManager, ByRef Current_System As FSASystem, ByVal SystemFilename As String) As Tool.ToolResponseFlags
        Dim cs As New ColorDialog()
        Dim current_color As Color = Color.Black
        Dim w As FSAGUIElement
        Dim result As DialogResult
        Dim any_select As Boolean = False

        cs.AnyColor = False
        cs.Color = Color.Black

        result = cs.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then
            current_color = cs.Color
            For Each w In Current_System.Elements.Values()
                ' ToArgb compares the packed colour value, so a named colour and an ARGB-built one
                ' with the same components match. For example, Color.Red matches FromArgb(255,
                ' 255, 0, 0).
                If w.Color.ToArgb = current_color.ToArgb Then
                    w.Selected = True
                    any_select = True
                Else
                    ' Non-matching elements are deselected, so afterwards the selection is exactly
                    ' the elements of the chosen colour.
                    w.Selected = False
                End If
            Next
            If any_select = True Then
                If GetType(QUALEZA.QUALEZASystem).IsAssignableFrom(Current_System.GetType) Then
                    'scale to fit
                    Dim newframe As New RectangleF(0, 0, Screen.PrimaryScreen.WorkingArea.Height * 0.75, Screen.PrimaryScreen.WorkingArea.Height * 0.75)
                    Dim currentsystem As QUALEZA.QUALEZASystem = Current_System
                    currentsystem.scale_system(newframe, True)
                End If
            End If
        End If
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Non-QUALEZA systems get a message and Failure. Otherwise QUALEZAValidator runs, and its
    ''' errors are shown one per line in a single message box. When Validate returns Nothing, no box
    ''' appears, and the result is Success.
    ''' </summary>
    Public Function Validate_tool(ByVal ActiveModuleManager As ModuleManager, ByRef Current_System As FSASystem, ByVal SystemFilename As String) As Tool.ToolResponseFlags
        If Not GetType(QUALEZA.QUALEZASystem).IsAssignableFrom(Current_System.GetType) Then
            MsgBox("Not a QualeZa Sytem!")
            Return Tool.ToolResponseFlags.Failure
        End If
        Dim ve As TELRORIA.Validator.ValidationError

        Dim validator As New QUALEZA.Validator.QUALEZAValidator
        Dim validation_errors() As TELRORIA.Validator.ValidationError = validator.Validate(CType(Current_System, QUALEZA.QUALEZASystem))

        If Not validation_errors Is Nothing Then
            Dim sb As New System.Text.StringBuilder
            ' The StringWriter writes into sb, so the text is read from sb once the writer is
            ' flushed and closed.
            Dim output As New System.IO.StringWriter(sb)
            For Each ve In validation_errors
                output.WriteLine(ve.ToString)
            Next
            output.Flush()
            output.Close()
            MsgBox(sb.ToString)
        End If
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Systems of other types are ignored without a message. Success is returned either way, so
    ''' this tool never reports a data change itself.
    ''' </summary>
    Public Function call_dynamic_validator(ByVal activeModulemanager As ModuleManager, ByRef current_system As FSASystem, ByVal systemfilename As String) As Tool.ToolResponseFlags
        If GetType(QUALEZA.QUALEZASystem).IsAssignableFrom(current_system.GetType) Then
            Dim dv As New Dynamic_Validator()
            dv.Show(CType(current_system, QUALEZA.QUALEZASystem))
        End If
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Other system types get a message and Success. For QUALEZA systems, Valid_Model_Run is
    ''' converted to Integer and compared with YesNo.Yes before any file is written.
    ''' </summary>
    Public Function Generate_Report(ByVal activeModulemanager As ModuleManager, ByRef current_system As FSASystem, ByVal systemfilename As String) As Tool.ToolResponseFlags
        If GetType(QUALEZA.QUALEZASystem).IsAssignableFrom(current_system.GetType) Then
            Dim currentsystem As QUALEZA.QUALEZASystem = current_system
            Dim sfd As New SaveFileDialog()
            Dim docs As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
            sfd.InitialDirectory = docs
            sfd.Filter = "HTML File|*.HTM;*.htm;*.html"
            sfd.DefaultExt = "htm"
            ' When Valid_Model_Run is not Yes, this branch only offers to validate and rerun the
            ' model, and no save dialog is shown. The HTML is only written from the Else branch,
            ' so the user has to run the tool again after a successful run.
            If CInt(currentsystem.Valid_Model_Run) <> QUALEZASystem.YesNo.Yes Then
                If MsgBox("The Model has either not been run, or its results have been invalidated through system changes. Run the model again?", MsgBoxStyle.YesNo, "Invalid Results") = MsgBoxResult.Yes Then
                    Dim validator As New QUALEZA.Validator.QUALEZAValidator
                    Dim validation_errors() As TELRORIA.Validator.ValidationError = validator.Validate(current_system)
                    ' The model starts only when check_and_display returns True, and that path
                    ' adds ChangedData. Answering No, or a failed check, falls through to plain
                    ' Success.
                    If QUALEZA.Validator.QUALEZAValidator.check_and_display(validation_errors, False) Then
                        Dim qmodel As New QUALEZA.Model.QUALEZA_model
                        qmodel.BeginRunModel(current_system, "report_file")
                        Return Tool.ToolResponseFlags.Success Or Tool.ToolResponseFlags.ChangedData
                    End If
                End If
            Else
                If sfd.ShowDialog = DialogResult.OK Then
                    docs = sfd.FileName
                    Dim qmodel As New QUALEZA.Model.QUALEZA_model
                    qmodel.make_HTML(current_system, docs)
                    ' The document is opened with TELRORIA.OpenDocument only if make_HTML has left
                    ' a file at the chosen path.
                    If IO.File.Exists(docs) Then
                        TELRORIA.OpenDocument(docs)
                    End If
                End If
            End If
        Else
            MsgBox("QualeZa Reports can only be generated for QualeZa Systems")
        End If
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Other system types return Failure. The dialog's result is stored before the form is
    ''' disposed, so the test that follows still has it.
    ''' </summary>
    Public Function call_dynamic_profiler(ByVal activeModulemanager As ModuleManager, ByRef current_system As FSASystem, ByVal systemfilename As String) As Tool.ToolResponseFlags
        If GetType(QUALEZA.QUALEZASystem).IsAssignableFrom(current_system.GetType) Then
            Dim frmElevations As New frmElevations2()
            frmElevations.import(CType(current_system, QUALEZA.QUALEZASystem))
            ' The profiles are edited in place, so when the dialog is not confirmed this returns
            ' Failure and the host rolls the edits back.
            Dim dlgResult As DialogResult = frmElevations.ShowDialog
            frmElevations.Dispose()
            If dlgResult = Windows.Forms.DialogResult.OK Then
                Return Tool.ToolResponseFlags.Success Or Tool.ToolResponseFlags.ChangedData
            Else
                Return Tool.ToolResponseFlags.Failure
            End If
        Else
            Return Tool.ToolResponseFlags.Failure
        End If
    End Function
    ''' <summary>
    ''' Import loads the current shared save options into the dialog, and Export replaces them only
    ''' on OK, so Cancel leaves them untouched. Success never carries ChangedData, since the options
    ''' live on QUALEZA_Constants rather than in the system.
    ''' </summary>
    Public Function call_adv_save(ByVal activeModulemanager As ModuleManager, ByRef current_system As FSASystem, ByVal systemfilename As String) As Tool.ToolResponseFlags
        If GetType(QUALEZA.QUALEZASystem).IsAssignableFrom(current_system.GetType) Then
            Dim adv As New Adv_File_options
            adv.Import(QUALEZA.QUALEZA_Constants.SaveOptsArray)
            adv.ShowDialog()
            If adv.DialogResult = DialogResult.OK Then
                QUALEZA.QUALEZA_Constants.SaveOptsArray = adv.Export()
            End If
            adv.Dispose()
        End If
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Works like call_adv_save, but on the shared model options array.
    ''' </summary>
    Public Function call_adv_model(ByVal activeModulemanager As ModuleManager, ByRef current_system As FSASystem, ByVal systemfilename As String) As Tool.ToolResponseFlags
        If GetType(QUALEZA.QUALEZASystem).IsAssignableFrom(current_system.GetType) Then
            Dim advm As New Adv_Model_options
            advm.Import(QUALEZA.QUALEZA_Constants.ModelOptsArray)
            advm.ShowDialog()
            If advm.DialogResult = DialogResult.OK Then
                QUALEZA.QUALEZA_Constants.ModelOptsArray = advm.Export()
            End If
            advm.Dispose()
        End If
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Checks no system type. Because current_system is ByRef and is reassigned from Export
    ''' whatever the dialog result, the caller receives the exported system even after Cancel. Only
    ''' OK adds ChangedData; anything else returns Failure.
    ''' </summary>
    Public Function call_default_mgr(ByVal activeModulemanager As ModuleManager, ByRef current_system As FSASystem, ByVal systemfilename As String) As Tool.ToolResponseFlags
        Dim dm As New frm_default_mgr
        ' The wizard edits the system in place, so Cancel returns Failure and the host rolls it back.
        dm.Import(current_system)
        Dim result As DialogResult = dm.ShowDialog()
        current_system = dm.Export()
        dm.Dispose()
        If result = DialogResult.OK Then Return Tool.ToolResponseFlags.Success Or Tool.ToolResponseFlags.ChangedData
        Return Tool.ToolResponseFlags.Failure
    End Function
    ''' <summary>
    ''' Proceeds whenever Valid_Model_Run is any value other than No. The form's two checkboxes
    ''' decide whether flow results and sizer results are written.
    ''' </summary>
    Public Function commit_model_results(ByVal activeModulemanager As ModuleManager, ByRef current_system As FSASystem, ByVal systemfilename As String) As Tool.ToolResponseFlags
        ' Results are written only while Valid_Model_Run is Yes, as the report tool requires.
        If CInt(DirectCast(current_system, QUALEZASystem).Valid_Model_Run) <> QUALEZASystem.YesNo.No Then
            Dim wf As Boolean
            Dim ws As Boolean
            Dim result As MsgBoxResult
            Dim frmCommitResults As New frmCommitResults
            result = frmCommitResults.ShowDialog()
            ' DialogResult.OK and MsgBoxResult.Ok both have the value 1, so the dialog's result
            ' can be held and compared as a MsgBoxResult.
            If result = MsgBoxResult.Ok Then
                wf = frmCommitResults.chkFlows.Checked
                ws = frmCommitResults.chkSizer.Checked
                DirectCast(current_system, QUALEZASystem).commitModelResults(wf, ws)
            End If
            frmCommitResults.Dispose()
            ' Only OK adds ChangedData; Cancel returns plain Success.
            If result = MsgBoxResult.Ok Then Return Tool.ToolResponseFlags.Success Or Tool.ToolResponseFlags.ChangedData
        Else
            MsgBox("No valid model results to write!")
        End If
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Unlike commit_model_results, this runs without checking Valid_Model_Run. The two checkbox
    ''' choices go straight to revertModelResults, and only OK adds ChangedData.
    ''' </summary>
    Public Function revert_model_results(ByVal activeModulemanager As ModuleManager, ByRef current_system As FSASystem, ByVal systemfilename As String) As Tool.ToolResponseFlags
        Dim result As MsgBoxResult
        Dim frmRevertResults As New frmRevertResults
        result = frmRevertResults.ShowDialog()
        If result = MsgBoxResult.Ok Then
            Dim wf As Boolean = frmRevertResults.chkFlows.Checked
            Dim ws As Boolean = frmRevertResults.chkSizer.Checked
            DirectCast(current_system, QUALEZASystem).revertModelResults(wf, ws)
        End If
        frmRevertResults.Dispose()
        If result = MsgBoxResult.Ok Then Return Tool.ToolResponseFlags.Success Or Tool.ToolResponseFlags.ChangedData
        Return Tool.ToolResponseFlags.Success
    End Function
    ''' <summary>
    ''' Each selected element that is a ManholeSewer, or a subclass of it, is renamed to its
    ''' FriendlyName plus " 1"; for example, "Sewer" becomes "Sewer 1". Every renamed element gets
    ''' the same suffix, so two selected elements with the same FriendlyName end up with identical
    ''' names. Selected elements of other types are skipped and not counted, so the "Nothing is
    ''' selected" message also appears when the selection holds only such elements.
    ''' </summary>
    Public Function resetElementNames(ByVal activeModulemanager As ModuleManager, ByRef current_system As FSASystem, ByVal systemfilename As String) As Tool.ToolResponseFlags
        Dim renamed_count As Integer = 0
        For Each w As FSAGUIElement In current_system.Elements.Values()
            If w.Selected = True Then
                If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(w.GetType) Then
                    renamed_count += 1
                    w.Name = w.FriendlyName & " 1"
                End If
            End If
        Next
        If renamed_count = 0 Then
            MsgBox("Nothing is selected- No names were changed.")
        Else
            MsgBox("Changed " & renamed_count.ToString & " element names.")
            Return Tool.ToolResponseFlags.Success Or Tool.ToolResponseFlags.ChangedData
        End If
        Return Tool.ToolResponseFlags.Success
    End Function
#End Region
End Class
