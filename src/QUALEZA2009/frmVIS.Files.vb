Imports TELRORIA.SWMMIO
Imports TELRORIA.Extensions
Imports FSAGUIExtensions
Imports System.IO


Partial Friend Class frmVIS
  Inherits Form
#Region "Windows Form Designer generated code "

#End Region

  'State Tracking



  Partial Friend Structure MouseState
    Private m_Buttons As MouseButtons
    Private m_ModifierKeys As Keys
    Private m_InitalPoint As Point
    Private m_CurrentPoint As Point
    Private m_TargetClicked As ClickTarget
    Private m_PreviousPoint As Point

    Public Property Buttons() As MouseButtons
      Get
        Return m_Buttons
      End Get
      Set(ByVal value As MouseButtons)
        m_Buttons = value
      End Set
    End Property

    Public Property ModifierKeys() As Keys
      Get
        Return m_ModifierKeys
      End Get
      Set(ByVal value As Keys)
        m_ModifierKeys = value
      End Set
    End Property

    Public Property InitalPoint() As Point
      Get
        Return m_InitalPoint
      End Get
      Set(ByVal value As Point)
        m_InitalPoint = value
      End Set
    End Property

    Public Property CurrentPoint() As Point
      Get
        Return m_CurrentPoint
      End Get
      Set(ByVal value As Point)
        ' The old point must be copied before the overwrite. Setting CurrentPoint is the only
        ' place m_PreviousPoint changes.
        m_PreviousPoint = m_CurrentPoint
        m_CurrentPoint = value
      End Set
    End Property
  End Structure


  ''' <summary>
  ''' Invokes the codOpen.ShowDialog with the proper filters and configures out open options, and
  ''' attempts to locate the proper file loader module.
  ''' </summary>
  ''' <returns>True if the system is a valid file to continue with.</returns>
  ''' <remarks>
  ''' This is suppose to find a loader module, invoke the create system which will automatically increment undo
  ''' as well.
  ''' </remarks>
  Friend Function LoadFile() As Boolean
    Dim Success As Boolean = False
    Dim Chosen As String = codOpen.FileName

    Dim LoaderTypes As New ArrayList
    Dim NumberOfLoaders As Integer, X As Integer
    Dim MenuDeclaration As New Text.StringBuilder
    Dim Loaders() As Loader, IsDirty As Boolean

    Dim SelectedLoader As Loader


    SetStatusBarText("Loading File...")
    Try


      ' This runs before the undo snapshot is taken, so cancelling the save prompt leaves
      ' nothing to restore.
      If Not SaveBeforeContinuing() Then Return False


      'Setup a secondary undo bufer
      SetSecondaryUndoState()

      'This save the dirty state of the program.
      IsDirty = Dirty

      Me.Cursor = Cursors.WaitCursor



      'Try and find a loader.

      Dim LoaderType As System.Type
      Dim LoadedMELNEDORSystem As FSASystem


      Try
        Dim SystemClasses As IFSAModuleClass()
        Dim SystemClass As FSASystem
        SystemClasses = MyModuleManager.GetClassesFromModules(GetType(FSASystem))
        If SystemClasses Is Nothing Then
        ElseIf SystemClasses.Length = 0 Then
        Else

          For Each I As IFSAModuleClass In SystemClasses
            SystemClass = CType(I, FSASystem)
            LoaderType = SystemClass.PreferedLoader
            If LoaderType Is Nothing Then
            Else
              ' Several system classes may share a loader, and each loader type is listed once.
              If LoaderTypes.Contains(LoaderType) Then
              Else
                LoaderTypes.Add(LoaderType)
              End If
            End If
          Next
        End If

        NumberOfLoaders = LoaderTypes.Count

        If NumberOfLoaders = 0 Then
          MsgBox("Was unable to find any load filters.")
          GoTo Finished
        End If

        ReDim Loaders(NumberOfLoaders - 1)
        For X = 0 To NumberOfLoaders - 1
          Try
            LoaderType = LoaderTypes.Item(X)
            Loaders(X) = LoaderType.Assembly.CreateInstance(LoaderType.FullName)
          Catch ex As Exception
            MsgBox("Unable to create the load filter " & LoaderType.FullName & ": " & ex.Message)
            GoTo Finished
          End Try
        Next

        ' Each Filter is a "description|pattern" pair, and the pairs are joined with "|". Filter
        ' n therefore corresponds to Loaders(n - 1).
        For X = 0 To NumberOfLoaders - 1
          MenuDeclaration.Append(Loaders(X).Filter)
          MenuDeclaration.Append("|"c)
        Next

        'Remove the last pipeline
        MenuDeclaration.Remove(MenuDeclaration.Length - 1, 1)

        '** Open File Dialog **

        With codOpen

          'Defualt File Object
          .DefaultExt = ""
          .FileName = ""
          .AddExtension = False

          'File check
          .CheckFileExists = True
          .DereferenceLinks = True
          .ReadOnlyChecked = False
          .ShowReadOnly = False

          .ShowHelp = False
          .Multiselect = False
          .ValidateNames = True

          'Dialog Modifers
          .RestoreDirectory = True

          'File Filters
          .Filter = MenuDeclaration.ToString
        End With

        ' The normal cursor is shown while the dialog is open, and the wait cursor comes back
        ' after it closes.
        Me.Cursor = Cursors.Default

        ' Cancelling still runs the inner Finally with Success False. That restores the snapshot
        ' and the previous dirty state.
        If Not codOpen.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then GoTo Finished

        Me.Cursor = Cursors.WaitCursor

        ' This lets the closed dialog area repaint before the possibly long load.
        Application.DoEvents()

        SelectedLoader = Loaders(codOpen.FilterIndex - 1)
        Chosen = codOpen.FileName
        ' The current system is replaced before loading. If the load fails, the snapshot taken
        ' above brings it back.
        CreateNewSystem(True, True, Nothing)

        LoadedMELNEDORSystem = SelectedLoader.LoadFSASystem(Chosen)

        ' A Nothing result counts as failure. GoTo leaves the Try, so Finally runs first and
        ' restores the snapshot.
        If LoadedMELNEDORSystem Is Nothing Then GoTo Finished

        CurrentSystem = LoadedMELNEDORSystem

        Success = True

      Catch ex As Exception
        Success = False
        MsgBox("An error occured trying to load your file.")
      Finally
        If Success Then 'The file was loaded
          AbandonSecondaryUndoState()
          UpdateGUIForNewObjectGraph(False)


          'make sure that the Y value of the pan factor is 1 or greater
          If CurrentSystem.PanFactor.Y < 1 Then
            CurrentSystem.PanFactor = New System.Drawing.PointF(CurrentSystem.PanFactor.X, 1)
          End If
          ' The pan factor is raised to at least 1 before it is written to the scroll bar, for
          ' example (0.4, 3.6) becomes hscr 1 and vscr 4.
          vscrPan.Value = CurrentSystem.PanFactor.Y

          'make sure the X value of the pan factor is 1 or greater
          If CurrentSystem.PanFactor.X < 1 Then
            CurrentSystem.PanFactor = New System.Drawing.PointF(1, CurrentSystem.PanFactor.Y)

          End If
          hscrPan.Value = CurrentSystem.PanFactor.X

          'This seems out of place.
          Dirty = False

          'Kill undo and redo buttons
          mnuUndo.Enabled = False
          mnuRedo.Enabled = False

          'clear the state of the undo buffer
          BufferHoldsRedo = False

          'Set the system file name and selection state
          SystemFileName = Chosen
          CurrentEditState.State = EditState.EditStates.SelectTool

          'Select nothing
          SelectElement(Nothing, True, True)
          RefreshFormTitle()
        Else 'The file was not loaded
          'Put back the secondary undo buffer onto the stack
          SecondaryUndoBuffer.Seek(0, SeekOrigin.Begin)
          RestoreFromBuffer(SecondaryUndoBuffer, False)

          'Set the dirty back to its original state
          Dirty = IsDirty
        End If

        Me.Cursor = Cursors.Default
      End Try
' Every GoTo arrives here after the inner Finally has run. The outer Finally still resets the
' cursor and status bar.
Finished:
      'When you invoke an Exit function witin a Try Catch Finally block, Finally is still invoked.
      Return Success

    Finally
      Me.Cursor = Cursors.Default
      ResetStatusBar()
    End Try
  End Function


  ''' <summary>
  ''' Bootstraps export file data and calls bottom function.
  ''' </summary>
  ''' <returns>True if the file was exported successfully.</returns>
  ''' <remarks></remarks>
  Friend Function ExportFile() As Boolean
    Dim MenuDeclaration As New Text.StringBuilder
    Dim SAVERS2() As Saver = Nothing, SAVETHIS As Saver = Nothing
    Dim X As Integer = 0

    SetStatusBarText("Saving File...")
    Try
      Try
        Dim ChoosenFile As String


        Try

          'Deselect any selected elements.
          SelectElement(Nothing, True, True)

          'Get all the savers
          Dim AllSavers() As IFSAModuleClass
          ' Nothing stops the export here. An empty result falls through to the X = 0 check
          ' below.
          AllSavers = MyModuleManager.GetClassesFromModules(GetType(Saver))
          If AllSavers Is Nothing Then
            MsgBox("No valid file output filters where found.")
            Return False
          End If

          For Each SV As Saver In AllSavers
            ' Only savers that can write the current system's type are offered, and the system's
            ' preferred saver is left out.
            If SV.CanSaveType(CurrentSystem.GetType) AndAlso SV.GetType IsNot CurrentSystem.PreferedSaver Then
              ReDim Preserve SAVERS2(X)
              SAVERS2(X) = SV
              X += 1
            End If
          Next
          If X = 0 Then
            MsgBox("No valid file export filters where found.")
            Return False
          End If

          ' The sort runs before the filter string is built, so filter positions follow the
          ' sorted order and FilterIndex - 1 indexes SAVERS2 directly. Array.Sort without a
          ' comparer needs the savers to implement IComparable, otherwise it throws and the
          ' catch below reports a save error.
          Array.Sort(SAVERS2)


          Dim SaverIndex As Integer
          'Use SAVERS2 to build the output file filter
          For SaverIndex = 0 To SAVERS2.GetUpperBound(0)
            MenuDeclaration.Append(SAVERS2(SaverIndex).Filter)
            MenuDeclaration.Append("|"c)
          Next

          'Remove the last pipeline
          MenuDeclaration.Remove(MenuDeclaration.Length - 1, 1)

          'File Filters
          Do

            'Defualt File Object
            csdSave.DefaultExt = ""
            csdSave.FileName = ""
            'File Filters
            csdSave.Filter = MenuDeclaration.ToString
            csdSave.CheckPathExists = True
            csdSave.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            'Filter Settings
            csdSave.AddExtension = False
            ' The dialog's own overwrite prompt is off because an extension may be appended
            ' afterwards, so the existence check below has to run on the final name instead.
            csdSave.OverwritePrompt = False
            csdSave.ShowHelp = False
            csdSave.ValidateNames = True


            'If a saver was already chosen, select it again.
            If SAVETHIS IsNot Nothing Then
              ' On a repeated pass the saver picked last time is preselected. FilterIndex is
              ' 1-based, and -1 from IndexOf leaves the dialog's index alone.
              SaverIndex = Array.IndexOf(Of SWMMIO.Saver)(SAVERS2, SAVETHIS)
              If SaverIndex <> -1 Then csdSave.FilterIndex = SaverIndex + 1

            End If
            Select Case csdSave.ShowDialog(Me)
              Case System.Windows.Forms.DialogResult.Cancel
                ' Only Cancel abandons the export; any other result takes the chosen file name.
                Return False
              Case Else
                ChoosenFile = csdSave.FileName
            End Select
            Me.Cursor = Cursors.WaitCursor


            SAVETHIS = SAVERS2(csdSave.FilterIndex - 1)

            'Get the selected filter from the dialog box and add an extension if it is needed.
            If Path.HasExtension(ChoosenFile) = False And SAVETHIS.FileExtension.Length > 0 Then
              If Path.GetFileName(ChoosenFile).IndexOf("."c) = -1 Then ChoosenFile &= "."c
              ChoosenFile &= SAVETHIS.FileExtension
            End If

            If File.Exists(ChoosenFile) Then
              ' Yes saves over the file, No loops back to the dialog with the same filter
              ' preselected, and Cancel abandons the export. The default button is No.
              Select Case MessageBox.Show("That file already exists. Would you like to overwrite?", _
                                          "Save File", MessageBoxButtons.YesNoCancel, _
                                          MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                Case Windows.Forms.DialogResult.Cancel
                  Return False
                Case Is = Windows.Forms.DialogResult.No
                Case Else : Exit Do
              End Select
            Else
              Exit Do
            End If
          Loop
          Dim Saved As Boolean
          Saved = SAVETHIS.SaveFSASystem(ChoosenFile, CurrentSystem)
          ' The selection is cleared both before and after saving, so nothing is left selected
          ' whichever way the save goes.
          SelectElement(Nothing, True, True)
          Return Saved
        Catch ex As Exception
          MsgBox("An error occured while saving your file. You data was not saved.")
          Return False
        End Try
      Finally
        Me.Cursor = Cursors.Default
        ' The name is cleared so the next save dialog opens empty.
        csdSave.FileName = ""
      End Try
    Finally
      ResetStatusBar()
    End Try

  End Function

  ''' <summary>
  ''' Bootstraps import data and calls to a function that brings in data.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>
  ''' The proper loader modules should be incremented automatically.
  ''' </remarks>
  Friend Function ImportFile() As Boolean
    Dim LoadIt As Boolean = False
    Dim Chosen As String = codOpen.FileName

    SetStatusBarText("Loading File...")
    Try

      If Not SaveBeforeContinuing() Then Return False

      ' The snapshot is taken after the save prompt, matching LoadFile.
      SetSecondaryUndoState()

      'Preserve the current dirty state
      Dim IsDirty As Boolean = Dirty

      Dim NumberOfLoaders As Integer, X As Integer
      Dim MenuDeclaration As Text.StringBuilder
      Dim SelectedLoader As Loader
      Dim Loaders() As Loader = Nothing
      Dim LoadedMELNEDORSystem As FSASystem

      Try


        'Find the loaders
        Dim AllLoaders() As IFSAModuleClass

        AllLoaders = MyModuleManager.GetClassesFromModules(GetType(Loader))
        If AllLoaders Is Nothing Then
          MsgBox("There are no valid file input filters availible.")
          GoTo Finished
        ElseIf AllLoaders.Length = 0 Then
          MsgBox("There are no valid file input filters availible.")
          GoTo Finished
        End If

        For Each LD As Loader In AllLoaders
          ' The system's own preferred loader is left out, so Import offers only other formats.
          ' The instances returned by the module manager are used directly.
          If LD.GetType IsNot CurrentSystem.PreferedLoader Then
            ReDim Preserve Loaders(NumberOfLoaders)
            Loaders(NumberOfLoaders) = LD
            NumberOfLoaders += 1
          End If
        Next

        If NumberOfLoaders = 0 Then
          MsgBox("There are no valid file input filters availible.")
          GoTo Finished
        End If

        MenuDeclaration = New Text.StringBuilder

        For X = 0 To NumberOfLoaders - 1
          MenuDeclaration.Append(Loaders(X).Filter)
          MenuDeclaration.Append("|"c)
        Next

        'Remove the last pipeline
        MenuDeclaration.Remove(MenuDeclaration.Length - 1, 1)

        '** Open File Dialog **

        With codOpen

          'Defualt File Object
          .DefaultExt = ""
          .FileName = ""
          .AddExtension = False

          'File check
          .CheckFileExists = True
          .DereferenceLinks = True
          .ReadOnlyChecked = False
          .ShowReadOnly = False

          .ShowHelp = False
          .Multiselect = False
          .ValidateNames = True

          'Dialog Modifers
          .RestoreDirectory = True

          'File Filters
          .Filter = MenuDeclaration.ToString
        End With

        If Not codOpen.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then GoTo Finished

        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        SelectedLoader = Loaders(codOpen.FilterIndex - 1)
        Chosen = codOpen.FileName
        CreateNewSystem(True, True, Nothing)

        LoadedMELNEDORSystem = SelectedLoader.LoadFSASystem(Chosen)

        If LoadedMELNEDORSystem Is Nothing Then GoTo Finished

        CurrentSystem = LoadedMELNEDORSystem

        LoadIt = True

      Catch ex As Exception
        LoadIt = False
        MsgBox("An error occured trying to load your file.")
      Finally
        If LoadIt Then

          AbandonSecondaryUndoState()

          UpdateGUIForNewObjectGraph(False)


          'make sure that the Y value of the pan factor is 1 or greater
          If CurrentSystem.PanFactor.Y < 1 Then
            CurrentSystem.PanFactor = New System.Drawing.PointF(CurrentSystem.PanFactor.X, 1)
          End If
          vscrPan.Value = CurrentSystem.PanFactor.Y

          'make sure the X value of the pan factor is 1 or greater
          If CurrentSystem.PanFactor.X < 1 Then
            CurrentSystem.PanFactor = New System.Drawing.PointF(1, CurrentSystem.PanFactor.Y)

          End If
          hscrPan.Value = CurrentSystem.PanFactor.X

          'Kill undo and redo buttons
          mnuUndo.Enabled = False
          mnuRedo.Enabled = False

          'clear the state of the undo buffer
          BufferHoldsRedo = False

          'Set the dirty bit
          Dirty = True


          'set the system file name
          SystemFileName = ""


          'Set the selection state
          CurrentEditState.State = EditState.EditStates.SelectTool
          SelectElement(Nothing, True, True)
          RefreshFormTitle()
        Else
          'put back the secondary undo buffer onto the stack
          SecondaryUndoBuffer.Seek(0, SeekOrigin.Begin)
          RestoreFromBuffer(SecondaryUndoBuffer, False)
          Dirty = IsDirty
        End If

        Me.Cursor = Cursors.Default
      End Try

Finished:
      ' Every path ends here, including failures, so the open dialog's file name is always
      ' cleared.
      codOpen.FileName = ""
      Return LoadIt


    Finally
      ResetStatusBar()
    End Try

  End Function

  ''' <summary>
  ''' Asks to save the current system, and rollsback if the users asks for imports/opening.
  ''' </summary>
  ''' <returns>False if the user wants to continue with the regular load+import actions.</returns>
  ''' <remarks></remarks>
  Friend Function SaveBeforeContinuing() As Boolean
    If Dirty Then
      Select Case MsgBox("Your file has changed, would you like to save?", MsgBoxStyle.YesNoCancel, "QUALEZA 2009")
        Case MsgBoxResult.Cancel : Return False
        ' Returns True when the caller may go on: there were no changes, the user chose No, or
        ' SaveFile returned True. It returns False on Cancel or when the save fails.
        ' SystemFileName may be empty, for example after an import.
        Case MsgBoxResult.Yes : Return SaveFile(SystemFileName, False)
        Case MsgBoxResult.No : Return True
      End Select

    Else
      Return True
    End If
  End Function

#Region "Tool Menus - Dynamic Creation"
  ''' <summary>
  ''' Creates the dynamic tool menus
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub SetToolMenus()

    'These are all the tools
    Dim ProviderTools As Tool.ToolCollection
    Dim SelectedTool As Tool
    Dim ToolProviders() As IFSAModuleClass

    Dim Tools As New Tool.ToolCollection
    Dim OrginizedMenus As New Hashtable
    Dim ListOfMenus As New ArrayList
    Dim ToolGroup As ToolGroupMenu

    Dim CurrentMenu As ToolGroupMenu
    Dim VisibleGroups As New Specialized.StringCollection

    'Clear the tool menus
    ClearToolMenus()

    'Get the tool proivders
    Try
      ToolProviders = MyModuleManager.GetClassesFromModules(GetType(ToolProvider))
    Catch ex As Exception
      Exit Sub
    End Try
    If ToolProviders Is Nothing Then
      Exit Sub
    ElseIf ToolProviders.Length < 1 Then
      Exit Sub
    End If

    For Each Cl As ToolProvider In ToolProviders
      Try
        ' A provider that throws is skipped so that the other providers still contribute tools.
        ProviderTools = Cl.GetTools(CurrentSystem.GetType)
        If ProviderTools IsNot Nothing Then
          For Each SelectedTool In ProviderTools
            Tools.Add(SelectedTool)
          Next
        End If
      Catch ex As Exception
      End Try
    Next

    'Get the names of the vauger tool generator 
    For Each M As MenuItem In TopMenus.MenuItems
      ' This runs after ClearToolMenus, so it captures only the fixed menus. Tools whose Group
      ' matches a fixed menu's text, or whose Group is empty, get no menu.
      VisibleGroups.Add(M.Text)
    Next

    'Note that the Tools collection automaticly sorts
    For Each SelectedTool In Tools
      'Make the tools
      If SelectedTool.Group = "" Then Continue For
      If VisibleGroups.Contains(SelectedTool.Group) Then Continue For


      If OrginizedMenus.Contains(SelectedTool.Group) = False Then
        ToolGroup = New ToolGroupMenu(SelectedTool.Group)
        AddHandler ToolGroup.Popup, AddressOf ToolGroupMenu_Popup
        OrginizedMenus.Add(SelectedTool.Group, ToolGroup)


        ' A Hashtable has no order, so this list keeps the groups in the order their first tool
        ' appeared.
        ListOfMenus.Add(ToolGroup)
      Else
        ToolGroup = CType(OrginizedMenus.Item(SelectedTool.Group), ToolGroupMenu)
      End If

      If SelectedTool.SubGroup = "" Then
        CurrentMenu = ToolGroup
      ElseIf OrginizedMenus.Contains(SelectedTool.Group & "~__~" & SelectedTool.SubGroup) = False Then
        CurrentMenu = New ToolGroupMenu(SelectedTool.SubGroup)
        ToolGroup.MenuItems.Add(CurrentMenu)
        AddHandler CurrentMenu.Popup, AddressOf ToolGroupMenu_Popup
        OrginizedMenus.Add(SelectedTool.Group & "~__~" & SelectedTool.SubGroup, CurrentMenu)
      Else
        CurrentMenu = CType(OrginizedMenus.Item(SelectedTool.Group & "~__~" & SelectedTool.SubGroup), ToolGroupMenu)
      End If


      Dim CurrentToolMenu As New ToolMenu
      CurrentToolMenu.Text = SelectedTool.FriendlyName
      CurrentToolMenu.AttachedToolHandler = SelectedTool.ToolFunction
      CurrentToolMenu.AttachedVisibilityHandler = SelectedTool.DisplayHandler
      CurrentToolMenu.RequestPresave = SelectedTool.AskForPresave
      AddHandler CurrentToolMenu.Click, AddressOf ToolMenu_Click
      CurrentMenu.MenuItems.Add(CurrentToolMenu)
    Next

    'Add the menu to the top level menu.
    TopMenus.MenuItems.AddRange(ListOfMenus.ToArray(GetType(MenuItem)))

    'Move the help menu... it can be expensive to find.
    Dim HelpIndex As Integer = TopMenus.MenuItems.IndexOf(mnuHelp)
    ' Help is moved to the end so it stays last after the tool groups are appended. mnuHelp must
    ' be a top-level item: IndexOf returns -1 otherwise, and RemoveAt then throws.
    TopMenus.MenuItems.RemoveAt(HelpIndex)
    TopMenus.MenuItems.Add(mnuHelp)


    'followers must clear the tool collection on their own time.
    VisibleGroups.Clear()
    OrginizedMenus.Clear()
    ListOfMenus.Clear()

    VisibleGroups = Nothing
    OrginizedMenus = Nothing
    ListOfMenus = Nothing

  End Sub

  ''' <summary>
  ''' Removes the tool menus added by SetToolMenus
  ''' </summary>
  ''' <remarks></remarks>
  Friend Sub ClearToolMenus()
    Dim ToUpdate As Stack
    Dim ToRemove As Stack
    Dim TGType As Type, ToolMenuType As Type, CurrentItem As MenuItem
    Dim GroupMenuItem As ToolGroupMenu
    Dim ListItem As MenuItem
    Dim ToolMenuItem As ToolMenu

    ToUpdate = New Stack
    ToRemove = New Stack
    TGType = GetType(ToolGroupMenu)
    ToolMenuType = GetType(ToolMenu)

    'Get a list of toolmenu groups
    For Each CurrentItem In TopMenus.MenuItems
      ' Only ToolGroupMenu items at the top level are collected, so the designer's fixed menus
      ' and their items are never removed.
      If TGType.IsAssignableFrom(CurrentItem.GetType) Then ToUpdate.Push(CurrentItem)
    Next

    'Mark the items for further scrubbing
    For Each CurrentItem In ToUpdate.ToArray
      ToRemove.Push(CurrentItem)
    Next

    'Mark the submenus (all of the tool menus)
    Do While ToRemove.Count >= 1
      CurrentItem = CType(ToRemove.Pop, MenuItem)
      For Each ListItem In CurrentItem.MenuItems
        ToRemove.Push(ListItem)
        ToUpdate.Push(ListItem)
      Next
    Loop

    ' ToUpdate received every parent before its children, so popping it detaches the deepest
    ' items first and reaches a group only after its children are gone.
    Do While ToUpdate.Count >= 1
      CurrentItem = CType(ToUpdate.Pop, MenuItem)

      'Remove event handelers
      If ToolMenuType.IsAssignableFrom(CurrentItem.GetType) Then
        ToolMenuItem = CType(CurrentItem, ToolMenu)
        Try
          ' Unhooking releases the handlers added in SetToolMenus. Failures here are ignored so
          ' the remaining items are still detached.
          RemoveHandler ToolMenuItem.Click, AddressOf ToolMenu_Click
        Catch ex As Exception
        End Try
      End If
      If TGType.IsAssignableFrom(CurrentItem.GetType) Then
        GroupMenuItem = CType(CurrentItem, ToolGroupMenu)
        Try
          RemoveHandler GroupMenuItem.Popup, AddressOf ToolGroupMenu_Popup
        Catch ex As Exception
        End Try
      End If

      'Clear subitems
      If CurrentItem.IsParent Then CurrentItem.MenuItems.Clear()

      'Remove from the parent
      If CurrentItem.Parent IsNot Nothing Then CurrentItem.Parent.MenuItems.Remove(CurrentItem)
    Loop

  End Sub

  ''' <summary>
  ''' Checks to see if the tool menu items need to be available/unavailable
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub ToolGroupMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim TG As ToolGroupMenu, TMType As Type
    Dim CurrentItem As MenuItem
    Dim TI As ToolMenu
    Dim ToolMenuType As Type
    Dim VisState As Tool.ToolVisibilityModes

    TG = CType(sender, ToolGroupMenu)
    TMType = GetType(ToolGroupMenu)
    ToolMenuType = GetType(ToolMenu)

    For Each CurrentItem In TG.MenuItems
      ' Only ToolMenu items are evaluated here. A subgroup has its own Popup handler, which runs
      ' when that subgroup opens.
      If ToolMenuType.IsAssignableFrom(CurrentItem.GetType) Then
        TI = CType(CurrentItem, ToolMenu)
        Try
          ' Availability is evaluated each time the menu opens, so it tracks the current system.
          ' A handler that throws hides its item. A Spacer shows as a separator. A value outside
          ' the known modes leaves the item unchanged.
          VisState = TI.AttachedVisibilityHandler.Invoke(MyModuleManager, CurrentSystem)
        Catch
          VisState = Tool.ToolVisibilityModes.Invisible
        End Try
        Select Case VisState
          Case Tool.ToolVisibilityModes.VisibleAndEnabled : TI.Visible = True : TI.Enabled = True
          Case Tool.ToolVisibilityModes.VisibleAndDisabled : TI.Visible = True : TI.Enabled = False
          Case Tool.ToolVisibilityModes.Invisible : TI.Visible = False : TI.Enabled = False
          Case Tool.ToolVisibilityModes.Spacer : TI.Text = "-" : TI.Visible = True
        End Select

      End If
    Next


  End Sub


  ''' <summary>
  ''' Invokes a tool
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub ToolMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim RedrawScroll As Boolean
    Dim ResultFlags As Tool.ToolResponseFlags
    Dim MenuItem As MenuItem
    Dim CurrentToolMenu As ToolMenu
    Dim ToolMenuType As Type
    Dim NewLocation As PointF

    ToolMenuType = GetType(ToolMenu)
    MenuItem = CType(sender, MenuItem)
    'Validate that the sender is the correct type
    If ToolMenuType.IsAssignableFrom(MenuItem.GetType) = False Then Exit Sub

    CurrentToolMenu = CType(MenuItem, ToolMenu)
    ' A separator has no tool to run.
    If CurrentToolMenu.AttachedToolHandler Is Nothing Then Exit Sub

    '***Get permission to make changes***

    'Check to see if the system should be saved to disk
    If CurrentToolMenu.RequestPresave Then
      If Not SaveBeforeContinuing() Then Exit Sub
      SetAutoSave()
    End If

    ' A snapshot is taken before the tool runs so any failure or unsuccessful result can be
    ' rolled back.
    SetSecondaryUndoState()

    'Lets finaly invoke the tool.
    Try
      ResultFlags = CurrentToolMenu.AttachedToolHandler.Invoke(MyModuleManager, CurrentSystem, SystemFileName)
    Catch ex As Exception
      SecondaryUndoBuffer.Seek(0, SeekOrigin.Begin)
      RestoreFromBuffer(SecondaryUndoBuffer, True)
      MsgBox("Error returned while trying to execute the tool.", MsgBoxStyle.Exclamation, "QUALEZA 2009")
      Exit Sub
    End Try

    'If the tool returned a message to display
    If (ResultFlags And Tool.ToolResponseFlags.VerboseResult) = Tool.ToolResponseFlags.VerboseResult Then
      If (ResultFlags And Tool.ToolResponseFlags.Success) = Tool.ToolResponseFlags.Success Then
        MsgBox(CurrentToolMenu.Text & " Succeded.", MsgBoxStyle.Information, "QUALEZA 2009")
      Else
        MsgBox(CurrentToolMenu.Text & " Failed.", MsgBoxStyle.Information, "QUALEZA 2009")
      End If
    End If

    'Exit if the tool was not a success.
    If (ResultFlags And Tool.ToolResponseFlags.Success) <> Tool.ToolResponseFlags.Success Then
      SecondaryUndoBuffer.Seek(0, SeekOrigin.Begin)
      RestoreFromBuffer(SecondaryUndoBuffer, True)
      Exit Sub
    End If

    'Start Reading the resulting flags
    If (ResultFlags And Tool.ToolResponseFlags.NeedsToSaveToNewFile) = Tool.ToolResponseFlags.NeedsToSaveToNewFile Then
      SystemFileName = ""
      RedrawScroll = True
    End If

    If (ResultFlags And Tool.ToolResponseFlags.ChangedSystemPointer) = Tool.ToolResponseFlags.ChangedSystemPointer Then
      UpdateGUIForNewObjectGraph(False)
      RefreshFormTitle()
      RedrawScroll = True
    End If

    If (ResultFlags And Tool.ToolResponseFlags.ChangedData) = Tool.ToolResponseFlags.ChangedData Then
      RedrawScroll = True
    End If

    ' An undo step is recorded only when a change flag is set. A tool that succeeds without
    ' setting one leaves no undo entry. A new change also invalidates redo.
    If RedrawScroll Then
      CommitSecondaryUndoState()
      'Amend redo
      BufferHoldsRedo = False
      tbbRedo.Enabled = False
      tbbUndo.Enabled = True
    Else
      AbandonSecondaryUndoState()
    End If


    'Clean up

    NewLocation = CurrentSystem.PanFactor
    ' The scroll bars reject values outside their range, so the pan position is clamped to
    ' 1..Maximum first. For example, (0, 250) with a vertical Maximum of 200 becomes (1, 200).
    ' Only the scroll bars change; CurrentSystem.PanFactor keeps its value.
    If NewLocation.X < 1 Then NewLocation.X = 1
    If NewLocation.Y < 1 Then NewLocation.Y = 1
    If NewLocation.X > hscrPan.Maximum Then NewLocation.X = hscrPan.Maximum
    If NewLocation.Y > vscrPan.Maximum Then NewLocation.Y = vscrPan.Maximum


    ' Assigning a Single to an Integer rounds to the nearest whole number, with halves going to
    ' even: 3.6 gives 4 and 2.5 gives 2.
    hscrPan.Value = NewLocation.X
    vscrPan.Value = NewLocation.Y

    UpdateSystem()
    pbPalette.Refresh()

  End Sub

#End Region


  Private Sub pgProperties_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pgProperties.MouseDown

  End Sub
End Class
