' Handles the editor's menu commands and the palette's mouse work: printing element properties
' through a pluggable printer, selecting elements, building the model menu from loaded modules and
' running a chosen model, exporting the diagram as an image, and turning presses, drags and
' releases into selections, moves, pans, pastes and new lines. MouseDown records the press in
' CurrentMouseState and sets DuringMouseOperation. MouseMove acts only while that flag holds, and
' MouseUp finishes the operation and clears it. Edits that could form an element loop take a
' snapshot first with SetSecondaryUndoState, then commit it, or restore it when RefreshConnections
' raises ElementLoopException. UpdateSystem is the shared step that pushes the current selection
' into the property grid and repaints the palette.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports MELNEDORTools
Imports MELNEDORTools.GUI
Imports MELNEDORTools.MELNEDORGraph
Imports Microsoft.Win32


Partial Friend Class frmVIS
    Inherits System.Windows.Forms.Form

#Region "Varibles"
    '## Don't Change This   ##

#End Region

#Region "Menu Strip"

    ''' <summary>
    ''' The printer type comes from the current system and is created by name. It builds a
    ''' PrintDocument for the system, which goes through the print dialog and then the preview.
    ''' Errors are caught and shown, and the status bar is reset in every case.
    ''' </summary>
    Private Sub mnuPrintProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintProperties.Click
        Me.SetStatusBarText("Printing Properties...")
        Try
            If CurrentSystem.GetInputPrinter() Is Nothing Then
                MsgBox("This kind of object graph does not support the printing of input.")
                Exit Try
            End If

            ' A type that does not derive from InputPrinter ends the command silently, unlike the
            ' Nothing case above.
            If Not GetType(InputPrinter).IsAssignableFrom(CurrentSystem.GetInputPrinter()) Then
                Exit Try
            End If

            ' The instance is created from the type's own assembly by its full name, so the
            ' printer type needs a parameterless constructor.
            Dim Printer As InputPrinter = CType(CurrentSystem.GetInputPrinter().Assembly.CreateInstance(CurrentSystem.GetInputPrinter.FullName), InputPrinter)

            Try
                Me.pdProperties = Printer.Initalize(CurrentSystem)

                cpdPrint.Document = Me.pdProperties
                ' The printer itself decides whether the dialog offers the Selection and
                ' page-range choices.
                cpdPrint.AllowSelection = Printer.ShowSelected
                cpdPrint.AllowSomePages = Printer.ShowPages

                ' Cancel detaches the document and leaves through Exit Try, and the inner Finally
                ' still disposes the printer.
                If cpdPrint.ShowDialog(Me) = DialogResult.Cancel Then
                    cpdPrint.Document = Nothing
                    Exit Try
                End If
                ' The user's printer and page choices are copied onto the document before the
                ' preview, so the preview uses them.
                Me.pdProperties.PrinterSettings = cpdPrint.PrinterSettings
                ' As in mnuPrintLayout_Click: the preview must not keep the dialog's controller.
                Me.pdProperties.PrintController = New StandardPrintController
                ' Detaching stops the shared dialog from keeping this document after the command.
                cpdPrint.Document = Nothing

                cppdPreview.Document = Me.pdProperties
                cppdPreview.ShowDialog()
                cppdPreview.Document = Nothing
            Finally
                ' The printer is disposed whether the preview completes, is cancelled or throws.
                If Printer IsNot Nothing Then
                    Printer.Dispose()
                    Printer = Nothing
                End If
            End Try
        Catch ex As Exception
            MsgBox("An error occured generating output:" & System.Environment.NewLine & ex.Message & System.Environment.NewLine & ex.StackTrace)
        End Try
        Me.ResetStatusBar()
    End Sub

    Private Sub mnuSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelectAll.Click

        ' The array is sized to the exact element count; with no elements its upper bound is -1,
        ' so it is empty.
        Dim Elements(Me.CurrentSystem.Elements.Values.Count - 1) As FSAGUIElement
        Dim index As Integer = 0
        For Each o As FSAGUIElement In Me.CurrentSystem.Elements.Values
            Elements(index) = o
            index += 1
        Next
        Me.SelectElements(Elements, True, True)
    End Sub

    ''' <summary>
    ''' Selects every element whose exact runtime type equals that of some selected element, because
    ''' the match is by Type equality and not by inheritance. For example, if the selected elements
    ''' are of types A and B, every A and every B becomes selected.
    ''' </summary>
    Private Sub mnuSelectLikeCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelectLikeCurrent.Click
        Dim SelectedTypes As New ArrayList()
        Dim Elements() As FSAGUIElement
        Dim index As Integer
        For Each o As FSAGUIElement In Me.CurrentSystem.Elements.Values()
            If o.Selected Then
                Dim t As Type = o.GetType
                If Not SelectedTypes.Contains(t) Then
                    SelectedTypes.Add(t)
                End If
            End If
        Next
        ' If nothing is selected, or nothing matches, Elements stays Nothing and SelectElements
        ' receives Nothing.
        Elements = Nothing
        index = 0
        For Each o As FSAGUIElement In Me.CurrentSystem.Elements.Values
            If SelectedTypes.Contains(o.GetType) Then
                ' ReDim Preserve grows the array by one slot for each match, so its final length
                ' equals the number of matches.
                ReDim Preserve Elements(index)
                Elements(index) = o
                index += 1
            End If
        Next
        Me.SelectElements(Elements, True, True)
    End Sub

    ''' <summary>
    ''' Rebuilds the model submenu. Old items are unhooked and removed, then each Model class from
    ''' the module manager gets an item if it can process the current system's type and its
    ''' validator, when it has one, accepts that type. With CleanOnly the menu is only emptied.
    ''' </summary>
    Friend Sub SetModelMenuOptions(Optional ByVal CleanOnly As Boolean = False)
        Dim t As Type = Me.CurrentSystem.GetType
        Dim m As ModelMenuItem
        ' RemoveHandler works with this fresh delegate because delegates to the same method on the
        ' same instance compare equal, so handlers added by earlier calls are removed.
        Dim handler As New EventHandler(AddressOf Me.ModelMenuClick)
        Dim c As Integer = 0
        Dim index As Integer = 0
        For Each m In Me.mnuModelList.MenuItems
            RemoveHandler m.Click, handler
        Next
        Me.mnuModelList.MenuItems.Clear()
        If CleanOnly Then
            Exit Sub
        End If

        Dim Models() As IFSAModuleClass = Me.MyModuleManager.GetClassesFromModules(GetType(Model))

        ' Nothing from the module manager shows one disabled placeholder item. An empty array adds
        ' no items, so the menu stays empty.
        If Models Is Nothing Then
            Me.mnuModelList.MenuItems.Add(MakeNullMenuItem())
            Exit Sub
        End If

        For Each Model As Model In Models
            If Model.CanProcess(t) Then
                Dim tValidator As Type = Model.GetValidator(Me.CurrentSystem.GetType())
                If tValidator IsNot Nothing Then
                    ' A validator is created only to ask CanValidate. A model with no validator
                    ' type is listed without this check.
                    Dim validator As Validator = DirectCast(tValidator.Assembly.CreateInstance(tValidator.FullName), Validator)
                    If Not validator.CanValidate(t) Then
                        Continue For
                    End If
                End If

                ' Models that are skipped do not use up a number, so numbering stays consecutive
                ' among the listed items.
                index = index + 1
                m = New ModelMenuItem()
                ' Items 1 to 9 get the access keys &1 to &9, the tenth gets &0, and later items
                ' are indented with no access key. For example, the fourth listed model reads "&4
                ' Name", with 4 as its key; ToString("#") yields the single digit.
                Select Case index
                    Case 10
                        m.Text = "&0 " & Model.FriendlyName
                    Case Is < 10
                        m.Text = "&" & index.ToString("#") & " " & Model.FriendlyName
                    Case Else
                        m.Text = "  " & Model.FriendlyName
                End Select
                m.Enabled = True
                m.Visible = True
                ' The item keeps the model's type and not an instance, so ModelMenuClick creates a
                ' fresh model for each run.
                m.AttachedModelType = Model.GetType
                AddHandler m.Click, handler
                Me.mnuModelList.MenuItems.Add(m)
                m = Nothing
                c = c + 1
            End If
        Next
    End Sub

    Private Function MakeNullMenuItem() As ModelMenuItem
        Dim m As New ModelMenuItem
        m.Text = "No Models Availible"
        m.Enabled = False
        m.Visible = True
        Return m
    End Function

    ''' <summary>
    ''' Runs the model chosen from the menu. It offers to save, validates, snapshots the system when
    ''' the model must not change it, autosaves, shows a status form fed by StateChanged events,
    ''' runs the model and then restores the snapshot or marks the document dirty.
    ''' </summary>
    Friend Sub ModelMenuClick(ByVal Sender As Object, ByVal e As EventArgs)

        Dim tempmsm As MemoryStream = Nothing
        Dim ErrorText As String
        Dim formatter As BinaryFormatter = Nothing

        Me.SetStatusBarText("Running Model...")

        Try

            ' Yes saves and abandons the run if saving fails, No continues unsaved, and Cancel
            ' abandons. Exit Sub inside the Try still runs the Finally, which resets the status
            ' bar.
            If Me.Dirty Then
                Select Case MsgBox("You have not yet saved. It it recommended that you do so before continuing. Do you wish to save?", MsgBoxStyle.YesNoCancel, "QUALEZA 2009")
                    Case MsgBoxResult.Yes
                        If Not Me.SaveFile(Me.SystemFileName, False) Then
                            Exit Sub
                        End If
                    Case MsgBoxResult.No
                    Case MsgBoxResult.Cancel
                        Exit Sub
                End Select
            End If

            ' Only a ModelMenuItem sender runs a model; any other sender reaches Exit Sub without
            ' doing anything.
            If GetType(ModelMenuItem).IsAssignableFrom(Sender.GetType) Then
                Dim MenuOption As ModelMenuItem = DirectCast(Sender, ModelMenuItem)
                Dim Model As Model = DirectCast(MenuOption.AttachedModelType.Assembly.CreateInstance(MenuOption.AttachedModelType.FullName), Model)
                ' A failed check jumps to FoundError, which beeps and shows ErrorText as an
                ' exclamation box.
                If Not ValidateSystem(Model, True) Then
                    ErrorText = "There where errors checking your model."
                    GoTo FoundError
                End If

                ' For a model without intentional side effects, the whole system is
                ' binary-serialized into memory before the run. Afterwards CurrentSystem is
                ' replaced by that copy, which discards whatever the model changed. 65536 is only
                ' the stream's starting capacity.
                If Not Model.CausesIntentionalSideEffects Then
                    tempmsm = New MemoryStream(65536)
                    formatter = New BinaryFormatter
                    formatter.Serialize(tempmsm, Me.CurrentSystem)
                End If

                Autosave.MakeAutoSave(Me.CurrentSystem, Me.SystemFileName)

                Me.ModelRunningForm = New frmModelStatus
                Me.ModelRunningForm.Owner = Me
                Me.ModelRunningForm.SetIndicatorState(LightStates.Green)
                Me.ModelRunningForm.Show()
                ' DoEvents lets the status form paint before BeginRunModel runs, because this
                ' handler waits for its result.
                Windows.Forms.Application.DoEvents()

                ' The handler is attached to the fresh Model instance created for this run, so
                ' progress from this run reaches ModelStateChanged.
                AddHandler Model.StateChanged, AddressOf Me.ModelStateChanged
                Dim RunResult As Model.ModelStateReturn = Model.BeginRunModel(Me.CurrentSystem, Me.SystemFileName)

                ' A failed run is reported only when its error message has non-blank text;
                ' otherwise it ends quietly.
                If Not RunResult.Success AndAlso RunResult.ErrorMessage IsNot Nothing AndAlso RunResult.ErrorMessage.Trim.Length > 0 Then
                    MsgBox(RunResult.ErrorMessage)
                End If

                SyncLock Me.ModelRunningForm
                    Me.ModelRunningForm.Owner = Nothing
                    Me.ModelRunningForm.Close()
                    ' With ModelRunningForm set to Nothing, any later ModelStateChanged call skips
                    ' the form updates, because it checks for Nothing first.
                    Me.ModelRunningForm = Nothing
                End SyncLock
                Windows.Forms.Application.DoEvents()

                If Not Model.CausesIntentionalSideEffects Then
                    ' The stream is rewound to its start before deserializing. This branch leaves
                    ' Dirty unchanged, while a side-effecting model's changes stay and mark the
                    ' document dirty.
                    tempmsm.Seek(0, SeekOrigin.Begin)
                    Me.CurrentSystem = CType(formatter.Deserialize(tempmsm), FSASystem)
                    tempmsm.Close()
                Else
                    Me.Dirty = True
                End If
            End If
            Exit Sub

FoundError:
            Beep()
            MsgBox(ErrorText, MsgBoxStyle.Exclamation)

        Finally
            Me.ResetStatusBar()
        End Try
    End Sub

    ''' <summary>
    ''' Integer.MinValue means "no change". A Completion of MinValue leaves the progress bar and
    ''' both labels alone, even when Stage or Message is given, and a NewLedState equal to MinValue
    ''' leaves the indicator. A Nothing Stage or Message leaves that label. Completion must fall
    ''' within the progress bar's range, or the Value setter throws. DoEvents at the end lets the
    ''' status form repaint during the run.
    ''' </summary>
    Friend Sub ModelStateChanged(ByVal Completion As Integer, ByVal Stage As String, ByVal Message As String, ByVal NewLedState As LightStates)
        If Me.ModelRunningForm IsNot Nothing Then
            If Completion <> Integer.MinValue Then
                Me.ModelRunningForm.pbState.Value = Completion
                If Stage IsNot Nothing Then
                    Me.ModelRunningForm.lblStage.Text = Stage
                End If
                If Message IsNot Nothing Then
                    Me.ModelRunningForm.lblMessage.Text = Message
                End If
            End If
        End If

        If NewLedState <> Integer.MinValue AndAlso Me.ModelRunningForm IsNot Nothing Then
            Me.ModelRunningForm.SetIndicatorState(NewLedState)
        End If

        Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub mnuHelpContents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelpContents.Click
        Call call_help()
    End Sub

    ''' <summary>
    ''' Opens Manual.pdf from the application's startup folder with OpenDocument. A missing file
    ''' shows the full path it looked for, and any exception is replaced by a generic message.
    ''' </summary>
    Public Sub call_help()
        Try
            Dim HelpFile As String = Application.StartupPath
            HelpFile = HelpFile & "\Manual.pdf"

            If File.Exists(HelpFile) Then
                OpenDocument(HelpFile)
            Else
                MsgBox("Could Not Find " & HelpFile)
            End If

        Catch ex As Exception
            MsgBox("Error Loading Help Documentation")
        End Try
    End Sub

    Private Sub mnuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCut.Click
        Me.cutSelected()
    End Sub

    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        Me.copySelected()
    End Sub

    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
        Me.pasteElements()
    End Sub

    Private Sub mnuExportLegacy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportLegacy.Click
        ExportFile()
    End Sub

    ''' <summary>
    ''' Exports the whole diagram as an image in the format that GraphicsTools.ExportFormat picks
    ''' for the chosen file name. The dialog starts in the user's Documents folder.
    ''' </summary>
    Private Sub mnuExportImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExportImage.Click

        Dim FolderName As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
        Dim sfd As New SaveFileDialog
        sfd.Filter = "Bitmap (*.bmp)|*.bmp|" & _
            "Joint Photographic Experts Group (*.jpg)|*.jpg|" & _
            "Graphics Interchange Format (*.gif)|*.gif|" & _
            "Tagged Image File Format (*.tif)|*.tif|" & _
            "Portable Network Graphics (*.png)|*.png|" & _
            "Windows Metafile (*.wmf)|*.wmf|" & _
            "All Image Files|*.bmp;*.jpg;*.gif;*.tif;*.png;*.wmf|" & _
            "All Files|*.*"
        sfd.DefaultExt = "bmp"
        sfd.FilterIndex = 1
        sfd.Title = "Export Image..."
        sfd.InitialDirectory = FolderName
        ' The dialog shows this last Filter list; FilterIndex 1 selects Bitmap.
        sfd.Filter = "Bitmap (*.bmp)|*.bmp|" & _
            "Joint Photographic Experts Group (*.jpg)|*.jpg|" & _
            "Graphics Interchange Format (*.gif)|*.gif|" & _
            "Tagged Image File Format (*.tif)|*.tif|" & _
            "Portable Network Graphics (*.png)|*.png|" & _
            "Windows Metafile (*.wmf)|*.wmf|" & _
            "Enhanced Windows Metafile (*.emf)|*.emf|" & _
            "Icon (*.ico)|*.ico|" & _
            "Exchangable Image File (*.exif)|*.exif|" & _
            "All Image Files|*.bmp;*.emf;*.exif;*.jpg;*.gif;*.tif;*.png;*.wmf;*.ico|" & _
            "All Files|*.*"

        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' From here FolderName holds the full chosen file path and not a folder.
            FolderName = sfd.FileName
            Dim g As Graphics = Nothing
            Dim c As Bitmap = Nothing
            ' The bitmap runs from the origin to the rounded bounds' right and bottom edges plus a
            ' 10-pixel margin, so blank space left of and above the bounds is included. For
            ' example, bounds with Right 500 and Bottom 300 give a 510 by 310 bitmap.
            Dim r As Rectangle = Rectangle.Round(Me.CurrentSystem.GetBounds(False))
            Try
                c = New Bitmap(r.Right + 10, r.Bottom + 10)
                c.SetResolution(96, 96)
                g = Graphics.FromImage(c)
                ' r now covers the whole bitmap and is passed to Draw as the area to draw.
                r = New Rectangle(0, 0, c.Width, c.Height)
                ' Drawn unzoomed and unpanned, as the bounds are, then the view is put back.
                Dim OldPan As PointF = Me.CurrentSystem.PanFactor
                Dim OldScale As Single = Me.CurrentSystem.ScaleMultiplier
                Me.CurrentSystem.PanFactor = PointF.Empty
                Me.CurrentSystem.ScaleMultiplier = 1
                Me.CurrentSystem.Draw(g, r, True)
                Me.CurrentSystem.PanFactor = OldPan
                Me.CurrentSystem.ScaleMultiplier = OldScale
                ' The file name goes to both Save and ExportFormat, so the extension the user
                ' typed decides the encoder.
                c.Save(FolderName, GraphicsTools.ExportFormat(FolderName))

                MsgBox("Sucessfully Saved " & FolderName)

            Catch ex As Exception
                MsgBox("Error: Cound not generate " & FolderName)
            End Try

            ' The Graphics and the bitmap are disposed after the Try, which is reached whether the
            ' export succeeded or failed, because all exceptions are caught above.
            If g IsNot Nothing Then
                g.Dispose()
            End If
            If c IsNot Nothing Then
                c.Dispose()
            End If

            g = Nothing
            c = Nothing
        End If

    End Sub

#End Region

#Region "Property and Object Pallete Pannel"

    ''' <summary>
    ''' Every change marks the document dirty and refreshes the grid. Only properties carrying
    ''' MustRedrawOnChangeAttribute also trigger UpdateSystem, which reselects and repaints.
    ''' </summary>
    Private Sub pgProperties_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        Dim RedrawAttribute As New MustRedrawOnChangeAttribute()
        If e.ChangedItem.PropertyDescriptor.Attributes.Matches(RedrawAttribute) Then
            Me.UpdateSystem()
        End If
        Me.Dirty = True
        Me.pgProperties.Refresh()
    End Sub

    ''' <summary>
    ''' Collects the selected elements, then reads the Arrows and Labels options from the current
    ''' user's registry into the system's settings. The grid shows the system itself when nothing is
    ''' selected and the selected elements otherwise, and the palette is repainted.
    ''' </summary>
    Friend Sub UpdateSystem()
        Dim i As Integer = 0
        Dim Elements() As Object = Nothing
        For Each e As Object In Me.CurrentSystem.Elements.Values
            If CType(e, FSAGUIElement).Selected Then
                ReDim Preserve Elements(i)
                Elements(i) = e
                i += 1
            End If
        Next

        ' CreateSubKey opens the options key, creating it if it does not exist, so the reads below
        ' never fail for a missing key.
        Dim k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\ZENDELIX\QualeZa_2009\Options")
        ' A missing value defaults to True, and CBool turns a stored "True" or "False" string into
        ' the Boolean.
        CurrentSystem.SetSetting("Arrows", CBool(k.GetValue("Arrows", True)))
        CurrentSystem.SetSetting("Labels", CBool(k.GetValue("Labels", True)))
        k.Close()

        If i = 0 Then
            Me.pgProperties.selectedItem = Me.CurrentSystem
        Else
            Me.pgProperties.selectedItems = Elements
        End If
        Me.pbPalette.Refresh()
    End Sub


    ''' <summary>
    ''' Draws the system into the clip rectangle, then overlays the selection box or the line being
    ''' drawn. The mouse points are kept in screen pixels and converted with ScalePointToSyxtel, so
    ''' the overlay is drawn in the system's coordinates. Its pen width is divided by
    ''' ScaleMultiplier, so at a scale of 2 it is 0.5.
    ''' </summary>
    Private Sub pbPalette_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbPalette.Paint
        Me.CurrentSystem.Draw(e.Graphics, e.ClipRectangle, True)

        Dim ip As PointF = Me.CurrentSystem.ScalePointToSyxtel(Me.CurrentMouseState.InitalPoint)
        Dim cp As PointF = Me.CurrentSystem.ScalePointToSyxtel(Me.CurrentMouseState.CurrentPoint)
        Dim p As New Pen(SystemColors.Highlight)
        If Me.DisplaySelectionBox Then
            Dim d As Single
            Dim l As Single = ip.X
            Dim t As Single = ip.Y
            Dim r As Single = cp.X
            Dim b As Single = cp.Y
            ' The corners are swapped so width and height are never negative. For example, a drag
            ' from (50,40) to (10,20) gives left 10, top 20, width 40 and height 20.
            If l > r Then
                d = l
                l = r
                r = d
            End If
            If t > b Then
                d = t
                t = b
                b = d
            End If
            p.DashStyle = DashStyle.Dot
            p.Width = 1.0F / Me.CurrentSystem.ScaleMultiplier
            e.Graphics.DrawRectangle(p, l, t, r - l, b - t)
        End If

        If Me.DuringCreateLine Then
            p.Width = 1.0F / Me.CurrentSystem.ScaleMultiplier
            e.Graphics.DrawLine(p, ip.X, ip.Y, cp.X, cp.Y)
        End If

        p.Dispose()
    End Sub

    Private Sub pbPalette_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbPalette.MouseEnter
    End Sub

    Private Sub pbPalette_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbPalette.MouseLeave
    End Sub

    ''' <summary>
    ''' Starts every palette mouse operation. MouseMove and MouseUp do nothing unless
    ''' DuringMouseOperation, set at the end here, is True.
    ''' </summary>
    Private Sub pbPalette_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPalette.MouseDown
        ' A press on the palette makes it the target of the edit keys and menus. It takes the
        ' focus too, so the keys reach the form (KeyPreview) and leave the grid.
        Me.paletteActive = True
        Me.pbPalette.Focus()

        ' An armed paste takes the press as its target point and starts no mouse operation.
        ' Paste saved the undo state when it was armed, so a loop rolls back to it.
        If Me.DuringPasteOperation Then
            Me.DuringPasteOperation = False
            ' The press position is converted from pixels to system units to give the paste point.
            Me.CurrentSystem.PasteElements(Me.CurrentSystem.ScalePointToSyxtel(e.X, e.Y))
            Try
                Me.CurrentSystem.RefreshConnections()
            Catch ex As FSASystem.ElementLoopException
                MessageBox.Show("You cannot paste that here. Doing so results in a loop.")
                Me.UndoBuffer.Seek(0, SeekOrigin.Begin)
                Me.RestoreFromBuffer(Me.UndoBuffer, False)
            End Try
            Me.Dirty = True
            Me.UpdateSystem()
            Me.ResetStatusBar()
            Exit Sub
        End If

        ' A second press while a click-click line is drawn continues that line.
        Dim ContinueLine As Boolean = Me.DuringMouseOperation And Me.DuringCreateLine

        ' The middle button pans whatever the tool; MouseUp returns to the select tool. The state
        ' changes first, because changing it ends any mouse operation.
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            Me.CurrentEditState.State = EditState.EditStates.PanTool
        End If

        ' The points are kept in screen pixels; Paint and MouseUp convert them.
        Me.CurrentMouseState.Reset()
        Me.CurrentMouseState.Buttons = e.Button
        Me.CurrentMouseState.ModifierKeys = System.Windows.Forms.Control.ModifierKeys
        Me.CurrentMouseState.InitalPoint = New Point(e.X, e.Y)
        Me.CurrentMouseState.SetCurrentPoint(e.X, e.Y)
        ' Clearing DuringMoveDrag makes MouseMove treat the first movement past the threshold as
        ' the start of a new move, with its own undo snapshot.
        Me.DuringMoveDrag = False

        If Me.CurrentEditState.State = EditState.EditStates.SelectTool Then
            ' The element hit by the press is remembered. A TargetPoint of 0 means empty space,
            ' which MouseMove and MouseUp treat as a rubber-band selection.
            Me.CurrentMouseState.TargetClicked = Me.CurrentSystem.GetClickTarget(Me.CurrentSystem.ScalePointToSyxtel(e.X, e.Y))
        ElseIf Me.CurrentEditState.State = EditState.EditStates.LineCreateTool Then
            ' MouseUp commits this snapshot or restores it when the new line makes a loop.
            Me.SetSecondaryUndoState()
            ' The line runs from the first click, so MouseUp sees one drag from it to the release.
            If ContinueLine Then
                Me.CurrentMouseState.InitalPoint = Me.ClickClickStartPoint
            End If
            ' A line started on an element's child point becomes that element's child.
            Me.StartedOnChild = Me.CurrentSystem.GetClickTarget(Me.CurrentSystem.ScalePointToSyxtel(Me.CurrentMouseState.InitalPoint), True).TargetPoint = ClickTarget.ClickPoints.ChildConnectPoint
            Me.DuringCreateLine = True
        End If

        Me.DuringMouseOperation = True
    End Sub

    ''' <summary>
    ''' Finishes the operation MouseDown began. A pan ends at once: a middle-button pan returns to
    ''' the select tool, while a pan made with the pan tool keeps that tool. Otherwise the distance
    ''' moved decides between a drag and a click.
    ''' </summary>
    Private Sub pbPalette_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPalette.MouseUp
        If Not Me.DuringMouseOperation Then
            Exit Sub
        End If

        Me.CurrentMouseState.SetCurrentPoint(e.X, e.Y)

        If Me.CurrentEditState.State = EditState.EditStates.PanTool Then
            Me.DuringMouseOperation = False
            If Me.CurrentMouseState.Buttons = Windows.Forms.MouseButtons.Middle Then
                Me.CurrentEditState.State = EditState.EditStates.SelectTool
            End If
            Me.CurrentMouseState.Reset()
            Exit Sub
        End If

        ' More than 4 pixels between press and release counts as a drag; 4 or fewer counts as a
        ' click.
        If Me.CurrentMouseState.GetDistanceMoved() > 4 Then
            If Me.CurrentEditState.State = EditState.EditStates.SelectTool Then
                'If the clickTarget is initialized to 0 then that means the user did not click on an object
                'therefore we shold check wich objects have been selected (draged across)
                If Me.CurrentMouseState.TargetClicked.TargetPoint = 0 Then
                    Dim x1 As Integer = Me.CurrentMouseState.InitalPoint.X
                    Dim y1 As Integer = Me.CurrentMouseState.InitalPoint.Y
                    Dim x2 As Integer = Me.CurrentMouseState.CurrentPoint.X
                    Dim y2 As Integer = Me.CurrentMouseState.CurrentPoint.Y

                    If x1 > x2 Then
                        Dim temp As Integer
                        temp = x1
                        x1 = x2
                        x2 = temp
                    End If
                    If y1 > y2 Then
                        Dim temp As Integer
                        temp = y1
                        y1 = y2
                        y2 = temp
                    End If

                    Dim sp As PointF = Me.CurrentSystem.ScalePointToSyxtel(x1, y1)

                    ' The box's origin is converted with ScalePointToSyxtel and its size is
                    ' divided by ScaleMultiplier. For example, a drag from (100,100) to (300,200)
                    ' at scale 2 gives a box 100 by 50 units.
                    Dim r As New RectangleF(sp.X, sp.Y, (x2 - x1) / Me.CurrentSystem.ScaleMultiplier, (y2 - y1) / Me.CurrentSystem.ScaleMultiplier)

                    Dim SelectedElements() As FSAGUIElement = Nothing

                    Dim i As Integer = 0
                    For Each MELNEDORElement As FSAGUIElement In CurrentSystem.Elements.Values
                        ' Only elements whose IsContainedBy returns True for the box are
                        ' collected; if none are, SelectedElements stays Nothing.
                        If MELNEDORElement.IsContainedBy(r) Then
                            ReDim Preserve SelectedElements(i)
                            SelectedElements(i) = MELNEDORElement
                            i += 1
                        End If
                    Next
                    Me.DisplaySelectionBox = False

                    If (Me.CurrentMouseState.ModifierKeys And Keys.Shift) <> Keys.Shift Then
                        Me.SelectElements(SelectedElements, True, True)
                    Else
                        Me.SelectElements(SelectedElements, False, True)
                    End If
                Else
                    ' A drag that began on an element ends a move here. A loop restores the
                    ' snapshot MouseMove took when the move began, and otherwise that snapshot is
                    ' committed.
                    Me.CurrentSystem.GUIWillMaintainPositions = False
                    Try
                        Me.CurrentSystem.RefreshConnections()
                    Catch InelLoopEx As FSASystem.ElementLoopException
                        MessageBox.Show("You cannot move that here. Doing so results in a loop.")
                        Me.SecondaryUndoBuffer.Seek(0, SeekOrigin.Begin)
                        Me.RestoreFromBuffer(Me.SecondaryUndoBuffer, True)
                        Exit Sub
                    End Try
                    Me.CommitSecondaryUndoState()
                    Me.pbPalette.Refresh()
                End If

            ElseIf Me.CurrentEditState.State = EditState.EditStates.LineCreateTool Then
                Dim Ele As FSAGUIElement
                ' A line started on a child point is created with the release point first and the
                ' press point second, the reverse of the other branch.
                If Me.StartedOnChild Then
                    Ele = Me.CreateLineOrLineRectElement(Me.CurrentEditState.ElementClassType, _
                                                         Me.CurrentSystem.ScalePointToSyxtel(Me.CurrentMouseState.CurrentPoint.X, Me.CurrentMouseState.CurrentPoint.Y), _
                                                         Me.CurrentSystem.ScalePointToSyxtel(Me.CurrentMouseState.InitalPoint.X, Me.CurrentMouseState.InitalPoint.Y))
                Else
                    Ele = Me.CreateLineOrLineRectElement(Me.CurrentEditState.ElementClassType, _
                                                         Me.CurrentSystem.ScalePointToSyxtel(Me.CurrentMouseState.InitalPoint.X, Me.CurrentMouseState.InitalPoint.Y), _
                                                         Me.CurrentSystem.ScalePointToSyxtel(Me.CurrentMouseState.CurrentPoint.X, Me.CurrentMouseState.CurrentPoint.Y))
                End If
                Me.DuringCreateLine = False
                ' The Shift test reads the keys held at release, not the ModifierKeys recorded at
                ' the press.
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) <> Keys.Shift Then
                    Me.UsedMultiCreate = False
                Else
                    Me.UsedMultiCreate = True
                End If

                Try
                    Me.CurrentSystem.RefreshConnections()
                Catch ex As FSASystem.ElementLoopException
                    MessageBox.Show("You cannot create that here. Doing so results in a loop.")
                    Me.SecondaryUndoBuffer.Seek(0, SeekOrigin.Begin)
                    Me.RestoreFromBuffer(Me.SecondaryUndoBuffer, True)
                    Exit Sub
                End Try
                Me.CommitSecondaryUndoState()
                Me.SelectElement(Ele, True, True)
                ' Without Shift one line is made and the select tool comes back.
                If Not Me.UsedMultiCreate Then Me.CurrentEditState.State = EditState.EditStates.SelectTool
            End If

        Else ' Me.CurrentMouseState.GetDistanceMoved() <= 4
            ' Without Shift, a click on an element selects it through SelectElement. With Shift,
            ' it toggles that element's Selected flag and refreshes the grid through UpdateSystem.
            ' A click on empty space changes nothing.
            If Me.CurrentEditState.State = EditState.EditStates.SelectTool Then
                If Me.CurrentMouseState.TargetClicked.TargetPoint <> 0 Then
                    If (Me.CurrentMouseState.ModifierKeys And Keys.Shift) = Keys.Shift Then
                        Me.CurrentMouseState.TargetClicked.TargetElement.Selected = _
                            Not Me.CurrentMouseState.TargetClicked.TargetElement.Selected
                        Me.UpdateSystem()
                    Else
                        Me.SelectElement(Me.CurrentMouseState.TargetClicked.TargetElement, True, True)
                    End If

                End If
            ElseIf Me.CurrentEditState.State = EditState.EditStates.LineCreateTool Then
                If Me.CurrentEditState.State = EditState.EditStates.LineCreateTool Then
                    ' A click without a drag in the line tool records the line's start and returns
                    ' before the cleanup. DuringMouseOperation and DuringCreateLine stay True, so
                    ' the next MouseDown sees ContinueLine and the next release draws from this
                    ' point.
                    Me.ClickClickStartPoint = Me.CurrentMouseState.InitalPoint
                    Exit Sub
                Else
                    If (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) <> Keys.Shift Then
                        Me.UsedMultiCreate = False
                    Else
                        Me.UsedMultiCreate = True
                    End If
                End If
            End If
        End If

        ' The grid is refreshed and the mouse state cleared at the end of every path that reaches
        ' here.
        Me.pgProperties.Refresh()
        Me.CurrentMouseState.Reset()
        Me.DuringMouseOperation = False
    End Sub

    ''' <summary>
    ''' With the select tool, once the threshold is passed or a move is under way, this either shows
    ''' the rubber band or moves the selected connect points. The pan tool scrolls, and any other
    ''' tool only repaints.
    ''' </summary>
    Private Sub pbPalette_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPalette.MouseMove

        If Not Me.DuringMouseOperation Then
            Exit Sub
        End If

        Me.CurrentMouseState.SetCurrentPoint(e.X, e.Y)

        If Me.CurrentEditState.State = EditState.EditStates.SelectTool Then

            If Me.CurrentMouseState.GetDistanceMoved() > 4 Or Me.DuringMoveDrag Then
                If Me.CurrentMouseState.TargetClicked.TargetPoint = 0 Then
                    Me.DisplaySelectionBox = True
                    Me.pbPalette.Refresh()
                Else
                    '## Move the selected Points ##
                    Dim dx, otherDx As Single
                    Dim dy, otherDy As Single

                    ' Each event normally moves by the step since the last point. On the first
                    ' move event the step is taken from the press point instead, so the distance
                    ' covered before the threshold is not lost. For example, a press at (10,10)
                    ' and a first event at (16,10) move by 6 pixels.
                    otherDx = Me.CurrentMouseState.CurrentPoint.X - Me.CurrentMouseState.GetLastPoint().X
                    otherDy = Me.CurrentMouseState.CurrentPoint.Y - Me.CurrentMouseState.GetLastPoint().Y
                    dx = otherDx
                    dy = otherDy

                    If Not Me.DuringMoveDrag Then
                        ' The snapshot is taken once per drag, before anything moves, so MouseUp
                        ' can restore it if the move creates a loop.
                        Me.SetSecondaryUndoState()
                        If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control Then
                            Me.BeginMultiMove(True)
                        Else
                            Me.BeginMultiMove(False)
                        End If
                        dx = Me.CurrentMouseState.CurrentPoint.X - Me.CurrentMouseState.InitalPoint.X
                        dy = Me.CurrentMouseState.CurrentPoint.Y - Me.CurrentMouseState.InitalPoint.Y
                    End If

                    ' Pixel steps become system units: 10 pixels at scale 2 is 5 units.
                    dx = dx / Me.CurrentSystem.ScaleMultiplier
                    dy = dy / Me.CurrentSystem.ScaleMultiplier

                    Dim Element As IFSAGUITwinPointObject

                    ' Parent and child endpoints come from separate lists and move by the same
                    ' step. Entries that are Nothing are skipped.
                    If Me.ParentPointsToBeMovedCursor <> 0 Then '##DO THE PARENT POINTS
                        For Each Element In Me.ParentPointsToBeMoved
                            If Element IsNot Nothing Then
                                Dim p As PointF
                                p = Element.ParentConnectPoint
                                p.X = p.X + dx
                                p.Y = p.Y + dy
                                Element.ParentConnectPoint = p
                            End If
                        Next
                    End If

                    If Me.ChildPointsToBeMovedCursor <> 0 Then  '##NOW DO THE CHILD###
                        For Each Element In Me.ChildPointsToBeMoved
                            If Element IsNot Nothing Then
                                Dim p As PointF
                                p = Element.ChildConnectPoint
                                p.X = p.X + dx
                                p.Y = p.Y + dy
                                Element.ChildConnectPoint = p
                            End If
                        Next
                    End If

                    Me.Dirty = True
                    Me.pbPalette.Refresh()
                End If
            End If
        ElseIf Me.CurrentEditState.State = EditState.EditStates.PanTool Then

            Dim dx As Single
            Dim dy As Single
            Dim tx As Single
            Dim ty As Single

            ' The pan step is the mouse step negated and divided by ScaleMultiplier, so a 10-pixel
            ' drag to the right at scale 1 lowers the horizontal value by 10.
            tx = Me.CurrentMouseState.CurrentPoint.X - Me.CurrentMouseState.GetLastPoint().X
            ty = Me.CurrentMouseState.CurrentPoint.Y - Me.CurrentMouseState.GetLastPoint().Y
            dx = -tx / Me.CurrentSystem.ScaleMultiplier
            dy = -ty / Me.CurrentSystem.ScaleMultiplier

            ' A step that would pass either end of a scroll bar pins the bar at that limit and
            ' drops the step on that axis. For example, with Value 3, Minimum 0 and dx -5, Value
            ' becomes 0 and dx becomes 0.
            If Me.hscrPan.Value + dx < Me.hscrPan.Minimum Then
                Me.hscrPan.Value = Me.hscrPan.Minimum
                dx = 0
            End If
            If Me.hscrPan.Value + dx > Me.hscrPan.Maximum Then
                Me.hscrPan.Value = Me.hscrPan.Maximum
                dx = 0
            End If
            If Me.vscrPan.Value + dy < Me.vscrPan.Minimum Then
                Me.vscrPan.Value = Me.vscrPan.Minimum
                dy = 0
            End If
            If Me.vscrPan.Value + dy > Me.vscrPan.Maximum Then
                Me.vscrPan.Value = Me.vscrPan.Maximum
                dy = 0
            End If

            ' PanFactor keeps the fractional pan, while the scroll bars get the CInt-rounded
            ' values. The pan belongs to the system, so changing it marks the document dirty.
            Dim vector As New PointF(Me.hscrPan.Value + dx, Me.vscrPan.Value + dy)
            Me.hscrPan.Value = CInt(vector.X)
            Me.vscrPan.Value = CInt(vector.Y)

            Me.CurrentSystem.PanFactor = vector
            Me.Dirty = True

            Me.pbPalette.Refresh()

            Me.pbPalette.Refresh()
        Else
            ' Other tools only repaint while the mouse moves.
            Me.pbPalette.Refresh()
            Exit Sub
        End If

    End Sub

#End Region

End Class
