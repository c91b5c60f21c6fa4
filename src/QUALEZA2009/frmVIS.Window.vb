Option Strict On
Option Explicit On
Imports System.IO
Imports System.IO.Path
Imports System.Runtime.Serialization.Formatters.Binary
Imports FSAGUIExtensions

Partial Friend Class frmVIS
    Inherits System.Windows.Forms.Form

    Private WithEvents CurrentEditState As EditState

    Friend Function GetModuleDir() As String
        Dim CurrentDir As String = System.Windows.Forms.Application.StartupPath
        ' The result always ends with a directory separator.
        If Not CurrentDir.EndsWith(CStr(DirectorySeparatorChar)) Then CurrentDir &= CStr(DirectorySeparatorChar)
        Return CurrentDir
    End Function

    '************************************************************************
    ' Method:	    frmVIS_Load()
    ' Description:	This method sets up various initialization for the form when it loads
    '               including Creating a new set of modules, a new blank system , 
    '               InitalSystem members,a default grid in the navigator, 
    '               the scroll bars, and blanks a statusbar.
    '************************************************************************
    Private Sub frmVIS_Load(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles MyBase.Load

        'Load modules
        MyModuleManager.LoadModules(GetModuleDir())
        'Create an empty system to begin with.
        CreateNewSystem()

        'Initialize our scroll bars 
        vscrPan.Maximum = MaximumYExtent
        vscrPan.Minimum = MinimumYExtent
        hscrPan.Maximum = MaximumXExtent
        hscrPan.Minimum = MinimumXExtent
        vscrPan.SmallChange = 10
        vscrPan.LargeChange = 100
        hscrPan.SmallChange = 10
        hscrPan.LargeChange = 100

        'Set System if defined
        If Not InitalSystem Is Nothing Then
            ' InitalSystem is set through SetInitalSystem before the form loads. It replaces the
            ' blank system created above.
            CurrentSystem = InitalSystem

            ' CreateNewSystem cleared SystemFileName, so the initial file name is applied after
            ' it.
            SystemFileName = InitalFilename
            UpdateGUIForNewObjectGraph()
            'force the scroll bars the deal with non-integer values.
            If CurrentSystem.PanFactor.Y < 1 Then CurrentSystem.PanFactor = New PointF(CurrentSystem.PanFactor.X, 1)
            vscrPan.Value = CInt(CurrentSystem.PanFactor.Y)
            If CurrentSystem.PanFactor.X < 1 Then CurrentSystem.PanFactor = New PointF(1, CurrentSystem.PanFactor.Y)
            hscrPan.Value = CInt(CurrentSystem.PanFactor.X)
        Else
            vscrPan.Value = 1
            hscrPan.Value = 1
        End If

        RefreshFormTitle()
        UpdateSystem()
        ResetStatusBar()

    End Sub

    Friend Sub RefreshFormTitle()
        Dim NewTitle As String = "QUALEZA 2009"
        ' And does not short-circuit, so SystemFileName.Length is read on every branch.
        ' SystemFileName must never be Nothing; CreateNewSystem sets it to "". When both are
        ' empty, only the base title is shown.
        If (Not CurrentSystem Is Nothing) And (SystemFileName.Length <> 0) Then
            NewTitle &= " - " & SystemFileName & " [" & CurrentSystem.FriendlyName & "]"
        ElseIf (Not CurrentSystem Is Nothing) And (SystemFileName.Length = 0) Then
            NewTitle &= " [" & CurrentSystem.FriendlyName & "]"
        ElseIf (CurrentSystem Is Nothing) And (SystemFileName.Length <> 0) Then
            NewTitle &= " - " & SystemFileName
        End If
        Me.Text = NewTitle
    End Sub

    Private Sub frmVIS_Closing(ByVal sender As Object, _
                             ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' A False result means the user cancelled, so the window stays open.
        If Not SaveBeforeContinuing() Then
            e.Cancel = True
            Exit Sub
        End If
        'save last mainform state
        If WindowState <> FormWindowState.Normal Then
            WindowState = FormWindowState.Normal
            Application.DoEvents()
        End If
        Dim mainform As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key if it exists and creates it otherwise.
        mainform = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ZENDELIX\QualeZa_2009\MainForm")
        mainform.SetValue("Width", DesktopBounds.Width)
        mainform.SetValue("Height", DesktopBounds.Height)
        mainform.SetValue("Top", DesktopBounds.Y)
        mainform.SetValue("Left", DesktopBounds.X)
        mainform.Close()

        ' This mirrors the CleanOnly teardown in UpdateGUIForNewObjectGraph.
        SetModelMenuOptions(True)
        ClearToolMenus()
    End Sub

    Private Sub frmVIS_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If paletteActive Then
            ' Delete is handled only while the palette is active, so Delete in other controls is
            ' not taken over.
            If e.KeyCode = Keys.Delete Then
                mnuDelete_Click(Me, New System.EventArgs)
                e.Handled = True
            End If

            If CurrentEditState.State = EditState.EditStates.SelectTool Then
                If e.KeyCode = Keys.ControlKey Then
                    pnMainStatus.Text = "Break Element Connections"
                ElseIf e.KeyCode = Keys.ShiftKey Then
                    pnMainStatus.Text = "Select Multiple Elements"
                End If
            End If
        End If
    End Sub

    Private Sub frmVIS_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If paletteActive Then
            ' Releasing Shift after a Shift-held multiple create returns to the select tool.
            If e.KeyCode = Keys.ShiftKey And UsedMultiCreate Then
                CurrentEditState.State = EditState.EditStates.SelectTool
            ElseIf e.KeyCode = Keys.Escape Then 'Escape cancels current activity
                ResetState()
                ' Selecting Nothing clears the whole selection.
                SelectElement(Nothing, True, True)
            ElseIf e.KeyCode = Keys.Add Or e.KeyCode = Keys.Oemplus Then
                pnMainStatus.Text = "Zoom in..."
                SetZoom(CurrentSystem.ScaleMultiplier * 2)

            ElseIf e.KeyCode = Keys.Subtract Or e.KeyCode = Keys.OemMinus Then
                pnMainStatus.Text = "Zoom out..."
                SetZoom(CurrentSystem.ScaleMultiplier / 2)

            ElseIf e.Modifiers = Keys.Control And e.KeyCode = Keys.Home Then
                pnMainStatus.Text = "Reset Zoom..."
                SetZoom(1)

            ElseIf e.KeyCode = Keys.PageUp Then
                SelectPrevElement()
                ' The region is a quarter of the palette size at the origin: an 800x600 palette
                ' gives 200x150.
                Dim ScaleRegion As New RectangleF(0, 0, CSng(pbPalette.Size.Width / 4), CSng(pbPalette.Size.Height / 4))
                CurrentSystem.scale_system(ScaleRegion, True)
                pbPalette.Refresh()

            ElseIf e.KeyCode = Keys.PageDown Then
                SelectNextElement()
                Dim ScaleRegion As New RectangleF(0, 0, CSng(pbPalette.Size.Width / 4), CSng(pbPalette.Size.Height / 4))
                CurrentSystem.scale_system(ScaleRegion, True)
                pbPalette.Refresh()
            End If
        End If

        ' A paste keeps its own status text until it ends.
        If Not DuringPasteOperation Then ResetStatusBar()
    End Sub

    Private Sub ResetState()
        pnMainStatus.Text = "Canceling..."
        'reset GUI to just selectool
        CurrentEditState.State = EditState.EditStates.SelectTool
        DuringMouseOperation = False
        DuringCreateLine = False
        'reset the DuringPasteOperation
        DuringPasteOperation = False
        CurrentMouseState.Reset()

        ' Dropping the secondary snapshot leaves the last committed undo state in place.
        AbandonSecondaryUndoState() 'reset undo state storage
        pnMainStatus.Text = "Cancel Complete!"
        ResetStatusBar()
    End Sub

    Private Sub frmVIS_SystemColorsChanged(ByVal sender As Object, _
                                          ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
        If Not CurrentSystem Is Nothing Then
            pbPalette.Invalidate()
            pbPalette.Refresh()
        End If
    End Sub

    '************************************************************************
    ' Method:	    UpdateGUIForNewObjectOraph()
    ' Description:	When reseting the system this is the method that deals with
    '               all of the GUI changes(ToolBar, MenuBar, ToolMenus, ValidationMenu, etc)
    '*************************************************************************
    Friend Sub UpdateGUIForNewObjectGraph(Optional ByVal CleanOnly As Boolean = False)
        SetToolBarButtons()
        SetModelMenuOptions(CleanOnly)

        ' The validation panel is always closed, because its results belong to the previous
        ' system.
        If CleanOnly Then
            ClearToolMenus()
        Else
            SetToolMenus()
        End If
        ClearAndCloseValidate()
    End Sub

    Friend Sub ClearAndCloseValidate()
        spnlValidate.SuspendLayout()
        lstValidate.Items.Clear()
        pnlValidate.Hide()
        spnlValidate.Panel2Collapsed = True
        spnlValidate.ResumeLayout()
    End Sub

    Public Sub PopulateAndShowValidate(ByVal ValidationInfo() As Validator.ValidationError)
        spnlValidate.SuspendLayout()
        Try
            lstValidate.Items.Clear()
            ' Passing Nothing leaves the list empty and the panel's visibility unchanged. Finally
            ' still resumes layout after this early exit.
            If ValidationInfo Is Nothing Then Exit Sub
            For Each NewVE As Validator.ValidationError In ValidationInfo
                lstValidate.Items.Add(NewVE.ToString)
            Next
            spnlValidate.Panel2Collapsed = False
            pnlValidate.Show()
        Finally
            spnlValidate.ResumeLayout()
        End Try
    End Sub

    Private Sub cmdHideValidate_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles cmdHideValidate.Click
        ClearAndCloseValidate()
    End Sub

    Friend Sub SetStatusBarText(ByVal NewText As String)
        ' Each call must be paired with ResetStatusBar. Nested pairs restore the outer text:
        ' "Undo..." returns after "Undoing..." is popped. DoEvents repaints the status bar before
        ' the long operation runs.
        StatusStack.Push(pnMainStatus.Text)
        pnMainStatus.Text = NewText
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Friend Sub ResetStatusBar()
        ' Unpaired resets, such as the one on key release, fall back to "Ready." once the stack is
        ' empty.
        If StatusStack.Count <= 0 Then
            pnMainStatus.Text = "Ready."
        Else
            pnMainStatus.Text = CStr(StatusStack.Pop)
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Friend Sub SelectElements(ByVal Elements() As FSAGUIElement, Optional ByVal ClearSelected As Boolean = True, Optional ByVal UpdateGrid As Boolean = True)
        Dim NewElement As FSAGUIElement
        Dim AnySelected As Boolean = False

        If Not Elements Is Nothing Then
            For Each NewElement In CurrentSystem.Elements.Values
                ' IndexOf returns one below the array's lower bound when the element is absent, so
                ' this test means "is in Elements". An array holding only Nothing matches no
                ' element, so it deselects everything when ClearSelected is set.
                If Array.IndexOf(Elements, NewElement) <> Elements.GetLowerBound(0) - 1 Then
                    NewElement.Selected = True
                    AnySelected = True
                ElseIf ClearSelected Then
                    NewElement.Selected = False
                End If
            Next
        Else
            For Each NewElement In CurrentSystem.Elements.Values
                If ClearSelected Then NewElement.Selected = False
            Next
        End If

        If AnySelected Then
            tbbCut.Enabled = True
            tbbCopy.Enabled = True
        Else
            tbbCut.Enabled = False
            tbbCopy.Enabled = False
        End If

        If UpdateGrid Then UpdateSystem()
    End Sub

    Friend Sub SelectElement(ByVal TargetElement As FSAGUIElement, Optional ByVal ClearSelected As Boolean = True, Optional ByVal UpdateGrid As Boolean = True)
        SelectElements(New FSAGUIElement() {TargetElement}, ClearSelected, UpdateGrid)
    End Sub

    Friend Sub SelectNextElement()

        Dim LastElement As FSAGUIElement = Nothing
        Dim CurrentElement As FSAGUIElement = Nothing
        Dim NewElement As FSAGUIElement = Nothing
        Dim CurrentSelection As FSAGUIElement() = Nothing
        Dim SetNewSelected As Boolean = False

        If Not CurrentSystem Is Nothing Then
            CurrentSelection = getSelectedElements()
            If CurrentSelection Is Nothing Then
                'Nothing was selected so make them select something
                If CurrentSystem.Elements.Count < 1 Then
                    Me.pnMainStatus.Text = ("No Elements to Select!")
                    Exit Sub
                End If

                ' The element collection has no index access, so the first enumerated element is
                ' taken by leaving the loop at once.
                For Each CurrentElement In CurrentSystem.Elements.Values
                    Exit For
                Next
                SelectElement(CurrentElement, True, True)
            Else
                ' Only the first selected element counts. Any other selected elements are
                ' deselected by the SelectElement call below.
                LastElement = CurrentSelection(0)
                For Each NewElement In CurrentSystem.Elements.Values
                    CurrentElement = NewElement
                    ' The match only sets the flag. The element found on the next pass is the one
                    ' that gets selected.
                    If Not SetNewSelected And CurrentElement.Key = LastElement.Key Then
                        SetNewSelected = True
                    ElseIf SetNewSelected Then
                        SetNewSelected = False
                        LastElement = CurrentElement
                        Exit For
                    End If
                Next
                ' The flag is still set only when the selected element was the last one. Clearing
                ' the selection and recursing then selects the first element, so the recursion
                ' ends after one level.
                If SetNewSelected Then
                    'No more elements to select
                    SelectElements(Nothing, True, True)
                    SelectNextElement()
                Else
                    'Select the next element.
                    SelectElement(LastElement, True, True)
                End If
            End If
        Else
            Me.pnMainStatus.Text = ("No System Loaded!")
        End If
    End Sub

    Friend Sub SelectPrevElement()
        Dim NewElement As FSAGUIElement = Nothing
        Dim LastElement As FSAGUIElement = Nothing
        Dim LastSelected As FSAGUIElement = Nothing
        Dim CurrentSelection As FSAGUIElement() = Nothing
        Dim CurrentElement As FSAGUIElement = Nothing

        If Not CurrentSystem Is Nothing Then
            CurrentSelection = getSelectedElements()
            If CurrentSelection Is Nothing Then
                'Nothing was selected so make them select something
                If CurrentSystem.Elements.Count < 1 Then
                    Me.pnMainStatus.Text = ("No Elements to Select!")
                    Exit Sub
                End If

                For Each NewElement In CurrentSystem.Elements.Values
                    Exit For
                Next
                SelectElement(NewElement, True, True)
            Else
                LastSelected = CurrentSelection(0)
                For Each NewElement In CurrentSystem.Elements.Values
                    CurrentElement = NewElement
                    If CurrentElement.Key = LastSelected.Key Then
                        Exit For
                    Else
                        LastElement = CurrentElement
                    End If
                Next
                ' LastElement stays Nothing only when the selected element is the first in
                ' enumeration order.
                If LastElement Is Nothing Then
                    ' After a For Each over a variable declared outside the loop, that variable
                    ' keeps the last element enumerated. This wraps selection from the first
                    ' element around to the last.
                    For Each CurrentElement In CurrentSystem.Elements.Values
                        'do nothing just fall out with the last element
                    Next
                    SelectElement(CurrentElement, True, True)
                Else
                    SelectElement(LastElement, True, True)
                End If
            End If
        Else
            Me.pnMainStatus.Text = ("No System Loaded!")
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty array, when nothing is selected. Callers test for Nothing. The
    ''' array grows by one slot per selected element.
    ''' </summary>
    Friend Function getSelectedElements() As FSAGUIElement()
        Dim Element As FSAGUIElement
        Dim SelectedElements As FSAGUIElement() = Nothing
        Dim Index As Integer = 0

        For Each Element In CurrentSystem.Elements.Values
            If Element.Selected Then
                ReDim Preserve SelectedElements(Index)
                SelectedElements(Index) = Element
                Index += 1
            End If
        Next
        Return SelectedElements
    End Function

    Friend Sub CreateNewSystem(Optional ByVal ClearUndo As Boolean = True, Optional ByVal ClearCheckpoint As Boolean = True, Optional ByVal ObjectGraphType As Type = Nothing)
        Dim GridControlFile As String = System.Windows.Forms.Application.StartupPath & "\PGControl.xml"
        'First Clear Out any Old System
        SetStatusBarText("Clearing System...")
        If Not CurrentSystem Is Nothing Then CurrentSystem = Nothing

        tbbBgimg.Pushed = False

        If ObjectGraphType Is Nothing Then
            ' With no type given, the module manager's default object graph type is used.
            CurrentSystem = DirectCast(MyModuleManager.DefaultObjectGraph.Assembly.CreateInstance(MyModuleManager.DefaultObjectGraph.FullName), FSASystem)
        Else
            CurrentSystem = DirectCast(ObjectGraphType.Assembly.CreateInstance(ObjectGraphType.FullName), FSASystem)
        End If
        CurrentSystem.Name = "New " & CurrentSystem.FriendlyName

        ' The grid control file is optional. Sorters are loaded only when the file exists.
        If File.Exists(GridControlFile) Then
            CurrentSystem.SetSetting("GridControlFile", GridControlFile)
            pgProperties.loadSorters(GridControlFile)
        End If

        'Set the GUI for this new system
        UpdateGUIForNewObjectGraph()
        UpdateSystem()


        RefreshFormTitle()
        CurrentEditState.State = EditState.EditStates.SelectTool
        CurrentMouseState.Reset()
        DuringCreateLine = False
        DisplaySelectionBox = False
        DuringMouseOperation = False
        DuringMoveDrag = False
        'Clear Undo and Checkpoint States
        If ClearUndo Then UndoBuffer = Nothing
        If ClearCheckpoint Then CheckpointBuffer = Nothing
        'Clear other state info
        SystemFileName = ""
        ' A freshly created system starts unmodified.
        Dirty = False

        vscrPan.Value = 1
        hscrPan.Value = 1
        CurrentSystem.PanFactor = New PointF(1, 1)
        pgProperties.DescriptionHeight = 100
        ResetStatusBar()
    End Sub

    'Set State Undo State
    Friend Sub SetUndoState()
        'Creates memory stream binary formatter and serializes out.
        Dim Formatter As New BinaryFormatter
        ' Each call replaces the previous buffer, so only one undo level exists. Any pending redo
        ' is discarded.
        UndoBuffer = New MemoryStream
        Formatter.Serialize(UndoBuffer, CurrentSystem)
        tbbUndo.Enabled = True
        tbbRedo.Enabled = False
        BufferHoldsRedo = False
    End Sub

    'This sets a temporary undo state so that we don't lose our
    'real Undo state if the operation is cancled. (ex: cntrl+z)
    Friend Sub SetSecondaryUndoState()
        Dim Formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Formatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        SecondaryUndoBuffer = New IO.MemoryStream
        Formatter.Serialize(SecondaryUndoBuffer, CurrentSystem)
    End Sub

    'This commits the temporary change and makes it the new real
    'state. As in SetUndoState, any pending redo is discarded.
    Friend Sub CommitSecondaryUndoState()
        If Not SecondaryUndoBuffer Is Nothing Then
            UndoBuffer = Nothing
            UndoBuffer = SecondaryUndoBuffer
            SecondaryUndoBuffer = Nothing
            tbbUndo.Enabled = True
            tbbRedo.Enabled = False
            BufferHoldsRedo = False
        End If
    End Sub

    'This discards the temporary state and reverts back to the
    'previous Undo State. (ex: cntrl-z)
    Friend Sub AbandonSecondaryUndoState()
        SecondaryUndoBuffer = Nothing
    End Sub

    Friend Sub RestoreFromBuffer(ByVal SourceBuffer As MemoryStream, Optional ByVal SetUndo As Boolean = True)
        Dim KeepUndo As New MemoryStream
        Dim Formatter As BinaryFormatter
        Dim LastFileName As String
        Dim WasDirty As Boolean = Dirty

        'Create a memory stream to actually hold the value for our current undo buffer.
        Formatter = New BinaryFormatter
        ' The current system is serialized before CreateNewSystem replaces it. That snapshot
        ' becomes the new undo state.
        Formatter.Serialize(KeepUndo, CurrentSystem)
        LastFileName = SystemFileName
        'Clear system and undo and checkpoint states.

        CreateNewSystem(False, False)
        CurrentSystem = CType(Formatter.Deserialize(SourceBuffer), FSASystem)
        SystemFileName = LastFileName
        Dirty = WasDirty

        ' The deserialized system can be a different type from the default one CreateNewSystem
        ' built, so the GUI is rebuilt for it.
        UpdateGUIForNewObjectGraph()

        UpdateSystem()

        RefreshFormTitle()

        'Set the undo state to the state that existed before we performed the undo so that this operation can be undone.
        If SetUndo Then
            UndoBuffer = KeepUndo
            BufferHoldsRedo = False
        End If
        SelectElement(Nothing, True, True)
    End Sub

    Friend Sub Undo()
        If Not UndoBuffer Is Nothing Then
            SetStatusBarText("Undoing...")
            'Position our UndoStream to the beggining.       
            UndoBuffer.Seek(0, SeekOrigin.Begin)

            ' RestoreFromBuffer stores the pre-undo system as the new UndoBuffer and clears
            ' BufferHoldsRedo. Setting the flag afterwards marks that single buffer as holding
            ' redo state. Calling Undo again swaps the two states back, which is how Redo works.
            RestoreFromBuffer(UndoBuffer, True)
            Dirty = True
            BufferHoldsRedo = True
            tbbRedo.Enabled = True
            tbbUndo.Enabled = False
        End If

        ResetStatusBar()
    End Sub

    Friend Sub Redo()
        ' Redo reuses Undo's swap, then resets the flags so the buffer again counts as an undo
        ' state.
        Undo()
        BufferHoldsRedo = False
        tbbRedo.Enabled = False
        tbbUndo.Enabled = True
    End Sub

    'It would be nice if the user could set a checkpoint so if they
    'make a mistake they could easily go back to know good state.
    Friend Sub Checkpoint()
        Dim Formatter As BinaryFormatter

        Formatter = New BinaryFormatter
        CheckpointBuffer = New MemoryStream
        Formatter.Serialize(CheckpointBuffer, CurrentSystem)
    End Sub

    'This restores the system to whatever state it was when the
    'users deemed it a checkpoint.
    Friend Sub RestoreCheckpoint()
        If CheckpointBuffer Is Nothing Then Exit Sub
        'again set the stream pointer to the beggining.
        CheckpointBuffer.Seek(0, SeekOrigin.Begin)

        RestoreFromBuffer(CheckpointBuffer, True)
        Dirty = True
    End Sub

    Friend Sub SetAutoSave()
        Autosave.MakeAutoSave(CurrentSystem, SystemFileName)
    End Sub

    Friend Sub DisconnectElement(ByVal Element As FSAGUIElement)
        CurrentSystem.DisconnectElement(Element)
        ' Every disconnection marks the system as changed.
        Dirty = True
    End Sub

    Friend Function SelectObjectGraphType() As Type
        Dim ObjectModules As IFSAModuleClass()
        Dim frmMList As New frmModuleList

        ObjectModules = MyModuleManager.GetClassesFromModules(GetType(FSASystem))

        ' Nothing tells the caller to abort. With a single module, it is used without prompting.
        If ObjectModules Is Nothing Then
            MsgBox("No Modules Found!, Please Contact Technical Support.")
            Return Nothing
        ElseIf ObjectModules.Length > 1 Then 'more then one module is loaded ask the user what kind of new system/object graph to create.
            frmMList.PopulateList(ObjectModules)
            If frmMList.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' Assigning to the function name sets the return value. Cancelling the dialog
                ' returns Nothing.
                SelectObjectGraphType = frmMList.SelectedModule.GetType
            Else
                SelectObjectGraphType = Nothing
            End If
            frmMList.Dispose()
            frmMList = Nothing
        Else
            Return ObjectModules(0).GetType
        End If
    End Function

    Friend Sub SetInitalSystem(ByVal NewSystem As FSASystem, ByVal Filename As String)
        InitalSystem = NewSystem
        InitalFilename = Filename
    End Sub

    Friend Function ValidateSystem(ByVal TargetModel As Model, Optional ByVal AllowGUI As Boolean = True) As Boolean
        Dim vgtCurrentValidator As Type
        Dim vValidator As Validator
        Dim vCurrentError As Validator.ValidationError
        Dim vValidationInfo() As Validator.ValidationError = Nothing

        vgtCurrentValidator = TargetModel.GetValidator(CurrentSystem.GetType)
        If Not vgtCurrentValidator Is Nothing Then
            vValidator = CType(vgtCurrentValidator.Assembly.CreateInstance(vgtCurrentValidator.FullName), Validator)
            vValidationInfo = vValidator.Validate(CurrentSystem)
        End If

        If AllowGUI Then PopulateAndShowValidate(vValidationInfo)

        ' A missing validator and a validator returning Nothing both count as failure. An empty
        ' result counts as success.
        If vValidationInfo Is Nothing Then
            Return False 'can't find a validator
        ElseIf vValidationInfo.Length = 0 Then
            Return True 'validated positive
        Else
            For Each vCurrentError In vValidationInfo
                ' Warnings fail validation only when WarningsAreErrors is set.
                If vCurrentError.Priority = Validator.ValidationError.PriorityLevels.Error Or (WarningsAreErrors And vCurrentError.Priority = Validator.ValidationError.PriorityLevels.Warning) Then
                    Return False
                End If
            Next
            Return True 'no errors.
        End If

    End Function

#Region "Menu Handlers"
    Private Sub mnuRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click
        pbPalette.Invalidate()
        pbPalette.Refresh()
        pgProperties.Refresh()
    End Sub

    '************************************************************************
    ' Method:	    mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' Description:	This is the Event that is called when the New menu form is selected.  
    '               This event first checks to see whether or not the last model was saved.
    '************************************************************************
    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        Dim ObjectGraphType As Type

        If Not SaveBeforeContinuing() Then Exit Sub    'Check to see if we need to Save first

        ObjectGraphType = SelectObjectGraphType()
        ' A cancelled or failed type choice leaves the current system untouched.
        If ObjectGraphType Is Nothing Then Exit Sub

        CreateNewSystem(ObjectGraphType:=ObjectGraphType)
        RefreshFormTitle()
    End Sub


    '************************************************************************
    ' Method:	    mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' Description:	This is the method that gets called when the UI is closing.
    '************************************************************************
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()  'Close from the GUI
    End Sub
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim aboutform As New frmAbout
        aboutform.SetModuleManager(MyModuleManager)
        aboutform.ShowDialog()
        aboutform = Nothing
    End Sub


    Private Sub mnuEdit_Select(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEdit.Select
        ' The menu items mirror the single shared buffer: undo and redo are never both enabled.
        If UndoBuffer Is Nothing Then
            mnuUndo.Enabled = False
            mnuRedo.Enabled = False
        Else
            If BufferHoldsRedo Then
                mnuRedo.Enabled = True
                mnuUndo.Enabled = False
            Else
                mnuUndo.Enabled = True
                mnuRedo.Enabled = False
            End If
        End If

        If CheckpointBuffer Is Nothing Then
            mnuRestoreChkPoint.Enabled = False
        Else
            mnuRestoreChkPoint.Enabled = True
        End If
    End Sub

    Private Sub mnuUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUndo.Click
        SetStatusBarText("Undo...")
        Undo()
        ResetStatusBar()
    End Sub

    Private Sub mnuRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRedo.Click
        SetStatusBarText("Redo...")
        Redo()
        ResetStatusBar()
    End Sub

    Private Sub mnuChkPoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChkPoint.Click
        SetStatusBarText("Setting checkpoint...")
        Checkpoint()
        ResetStatusBar()
    End Sub

    Private Sub mnuRestoreChkPoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRestoreChkPoint.Click
        SetStatusBarText("Restoring from checkpoint...")
        RestoreCheckpoint()
        ResetStatusBar()
    End Sub

    '************************************************************************
    ' Method:	    mnuDelete_Click()
    ' Description:	This is the method that gets called when the user selects delete from the edit
    '               menu or presses the delete key.  It is responsible for deleting all of the currently
    '               selected elements from the current system and fixing any other elements that
    '               were connected to the deleted elements so that they no longer reference the 
    '               deleted elements.
    '************************************************************************
    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        Dim vCurElement As FSAGUIElement
        Dim vElementList As New Queue

        'before we delete any elements make sure nothing else is connected to
        'any of the elements that are about to be deleted.
        SetUndoState()
        For Each vCurElement In CurrentSystem.Elements.Values
            If vCurElement.Selected Then
                DisconnectElement(vCurElement)
                'since CurrentSystem.Elements is a dictatory when you enumerate it 
                'you can't modify it.  So if we remove the connection above that
                'might include deleting another selected element in the dictionary
                'hence modifying CurrentSystem.Elements.  To get around this
                'problem copy all of the elements into a queue before we remove them. 
                vElementList.Enqueue(vCurElement)
            End If
        Next
        'now remove the elements.
        Do While vElementList.Count <> 0
            vCurElement = DirectCast(vElementList.Dequeue, FSAGUIElement)
            CurrentSystem.Elements.Remove(vCurElement.Key)
            vCurElement = Nothing
        Loop
        tbbUndo.Enabled = True
        tbbRedo.Enabled = False
        UpdateSystem()
    End Sub

    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        If SaveFile(SystemFileName, False) Then MsgBox("File Saved Successfully", MsgBoxStyle.Information, "QUALEZA 2009")
    End Sub

    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        If SaveFile(SystemFileName, True) Then MsgBox("File Saved Successfully")
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        LoadFile()
    End Sub

    Private Sub mnuImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImport.Click
        ImportFile()
    End Sub

    Private Sub mnuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoomIn.Click
        SetZoom(CurrentSystem.ScaleMultiplier * 2)
    End Sub

    Private Sub mnuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoomOut.Click
        SetZoom(CurrentSystem.ScaleMultiplier / 2)
    End Sub

    Private Sub mnuZoomNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoomNormal.Click
        SetZoom(1)
    End Sub

    Private Sub mnuOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions.Click
        Dim NewForm As New frmOptions
        NewForm.ShowDialog()
        UpdateSystem()
    End Sub

    '************************************************************************
    ' Method:	    mnuPrintLayout_Click (ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' Description:	This method activates the print preview control.
    '************************************************************************
    Private Sub mnuPrintLayout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintLayout.Click
        SetStatusBarText("Printing Layout...")
        Try
            cpdPrint.Document = pdLayout
            ' Allowing Selection is what lets PrintPage print only the selected elements, through
            ' PrintRange.Selection.
            cpdPrint.AllowSelection = True
            cpdPrint.AllowSomePages = False
            cpdPrint.AllowPrintToFile = False
            Select Case cpdPrint.ShowDialog(Me)
                Case Windows.Forms.DialogResult.Cancel
                    cpdPrint.Document = Nothing
                Case Else
                    pdLayout.PrinterSettings = cpdPrint.PrinterSettings
                    ' Mono's print dialog leaves a printing controller on the document, which the
                    ' preview would keep and send the pages to the printer: a plain one is set back.
                    pdLayout.PrintController = New Printing.StandardPrintController
                    cppdPreview.Document = pdLayout
                    cppdPreview.ShowDialog()
                    cppdPreview.Document = Nothing
            End Select
        Catch ipe As Printing.InvalidPrinterException
            'Ignore
        Catch ex As Exception
            MsgBox("An error occured generating output:" & Environment.NewLine & ex.Message & Environment.NewLine & ex.StackTrace)
        End Try
        ResetStatusBar()
    End Sub

    Sub pdLayout_PrintPage(ByVal s As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdLayout.PrintPage
        Try
            Dim PrintBounds As Rectangle
            Dim OldPan As PointF
            Dim OldScale As Single
            Dim SelectionOnly As Boolean
            Dim FullRegion As RectangleF
            Dim WidthScale As Single
            Dim HeightScale As Single

            SelectionOnly = DirectCast(s, Printing.PrintDocument).PrinterSettings.PrintRange = Printing.PrintRange.Selection
            FullRegion = CurrentSystem.GetBounds(SelectionOnly)
            PrintBounds = e.MarginBounds
            ' An empty region would divide by zero below. Nothing has changed yet, so leaving here
            ' needs no restore.
            If FullRegion.Width = 0 Then Exit Try
            If FullRegion.Height = 0 Then Exit Try
            ' The smaller ratio keeps the whole region on the page. A 700x900 margin area and a
            ' 1400x1200 region give 0.5 and 0.75, so 0.5 is used.
            WidthScale = PrintBounds.Width / FullRegion.Width
            HeightScale = PrintBounds.Height / FullRegion.Height

            OldScale = CurrentSystem.ScaleMultiplier
            If WidthScale < HeightScale Then
                CurrentSystem.ScaleMultiplier = WidthScale
            Else
                CurrentSystem.ScaleMultiplier = HeightScale
            End If
            OldPan = CurrentSystem.PanFactor
            ' The pan shifts the region's origin onto the margin corner. For X = 200, margin X =
            ' 100 and scale 0.5, the pan X is 0. The bounds then run from (0,0) to the margin's
            ' right and bottom, so the visible area reaches the region's right and bottom.
            CurrentSystem.PanFactor = New PointF(FullRegion.X - (CSng(PrintBounds.X / CurrentSystem.ScaleMultiplier)), _
                                                 FullRegion.Y - (CSng(PrintBounds.Y / CurrentSystem.ScaleMultiplier)))
            PrintBounds = New Rectangle(0, 0, PrintBounds.Right, PrintBounds.Bottom)

            CurrentSystem.Draw(e.Graphics, PrintBounds, False)

            'Reset settings
            CurrentSystem.PanFactor = OldPan
            CurrentSystem.ScaleMultiplier = OldScale

        Catch ex As Exception
            MsgBox("An error occured generating output:" & Environment.NewLine & ex.Message & Environment.NewLine & ex.StackTrace)
        End Try

        ' The whole layout is fitted onto one page, so there is never a second page.
        e.HasMorePages = False
    End Sub
#End Region

End Class
