' Implements the diagram-editing side of the form: preparing drags of selected elements and their
' links, building the element tool bar by reflection over the current system's type, switching
' tools, creating named line elements, cut, copy and paste, top tool bar commands, panning, wheel
' zoom and saving through a saver chosen by the system. All of it works on the shared
' CurrentSystem and CurrentEditState, and reports changes through Dirty, SetUndoState and repaints
' of pbPalette. Tool buttons and edit state stay linked: tbTools_ButtonClick sets the state and
' CurrentEditState_StateChanging presses the matching button. Wheel zooming ends in SetZoom, so
' ScaleMultiplier, PanFactor and the pan scroll bars move together.
Partial Friend Class frmVIS
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Private Declarations "

#End Region

#Region " Internal Subs "
    ''' <summary>
    ''' Prepares a drag of the selected elements by filling two arrays: ChildPointsToBeMoved holds
    ''' elements whose child connect points follow the mouse, and ParentPointsToBeMoved holds those
    ''' whose parent connect points do. ChildPointsToBeMovedCursor and ParentPointsToBeMovedCursor
    ''' hold their counts. With DisconnectAndMove False, each list grows by one level of connected
    ''' neighbours so links stay joined. With True, each selected element is detached and only some
    ''' neighbours are linked back. DuringMoveDrag and GUIWillMaintainPositions are left True.
    ''' </summary>
    Friend Sub BeginMultiMove(Optional ByVal DisconnectAndMove As Boolean = False)
        DuringMoveDrag = True

        ' A drag started on an unselected element first adds it to the selection, so the clicked
        ' element is among those moved.
        If CurrentMouseState.TargetClicked.TargetElement.Selected = False Then
            SelectElement(CurrentMouseState.TargetClicked.TargetElement, False, True)
        End If

        ' The grabbed point can limit which end moves only when exactly one element is selected,
        ' so the selected elements are counted first.
        DragSelectedCount = 0
        For Each t_element As FSAGUIElement In CurrentSystem.Elements.Values()
            If t_element.Selected Then DragSelectedCount += 1
        Next

        Dim DriveP As Boolean = False
        Dim DriveC As Boolean = False

        If DragSelectedCount = 1 Then

            ' With one element selected, grabbing its ChildConnectPoint sets only DriveC, so just
            ' that end is listed to move and the parent end stays fixed. ParentConnectPoint does
            ' the reverse, and Body or any other point moves both ends.
            Select Case CurrentMouseState.TargetClicked.TargetPoint

                Case ClickTarget.ClickPoints.Body
                    DriveP = True
                    DriveC = True
                Case ClickTarget.ClickPoints.ChildConnectPoint
                    DriveC = True
                Case ClickTarget.ClickPoints.ParentConnectPoint
                    DriveP = True
                Case Else
                    DriveP = True
                    DriveC = True
            End Select

        Else
            ' With two or more elements selected, both ends of each one move, keeping the group's
            ' shape.
            DriveP = True
            DriveC = True
        End If

        ' Cursors restart at zero for each drag, and each ReDim Preserve grows an array by one
        ' slot, so after filling, an array's length equals its cursor. The later "If ...Cursor
        ' Then" tests keep an array that received nothing in this call from being walked.
        ParentPointsToBeMovedCursor = 0
        ChildPointsToBeMovedCursor = 0

        Dim foundparams As Boolean = False

        ' Every selected element joins ChildPointsToBeMoved, but only when child ends are driven.
        If DriveC Then
            For Each t_element As FSAGUIElement In CurrentSystem.Elements.Values()
                If t_element.Selected Then


                    ReDim Preserve ChildPointsToBeMoved(ChildPointsToBeMovedCursor)
                    ChildPointsToBeMoved(ChildPointsToBeMovedCursor) = t_element
                    ChildPointsToBeMovedCursor += 1

                End If
            Next
        End If

        ' Likewise every selected element joins ParentPointsToBeMoved, but only when parent ends
        ' are driven.
        If DriveP Then
            For Each t_element As FSAGUIElement In CurrentSystem.Elements.Values()
                If t_element.Selected Then
                    ReDim Preserve ParentPointsToBeMoved(ParentPointsToBeMovedCursor)
                    ParentPointsToBeMoved(ParentPointsToBeMovedCursor) = t_element
                    ParentPointsToBeMovedCursor += 1
                End If
            Next
        End If

        If DisconnectAndMove = False Then
            'at this point the basic parameters have been set up. How we proceed depends on wether the disconnect modifier is on.  If not, some children may become ommited, some parents promoted to children, some children may be promoted to parents, and longs as you may be moving the child you are moving it's parent, no parents are not moved unless specifically selected.

            'Begin Disconnect Modifier Off

            'this is the easy case. all they were selected already


            'put in the parents of the children selected first...
            If ParentPointsToBeMovedCursor Then
                ' Each element whose parent end moves brings its Parent into ChildPointsToBeMoved,
                ' so the parent moves at its child end and stays joined. Example: selecting only
                ' child C of parent P and dragging its body gives both lists {C}, and this loop
                ' makes the child list {C, P}.
                For Each temp_element As FSAGUIElement In ParentPointsToBeMoved
                    If GetType(IFSAGUIChild).IsAssignableFrom(temp_element.GetType()) Then
                        Dim TempChild As IFSAGUIChild = temp_element
                        If Not TempChild.Parent Is Nothing Then
                            If ChildPointsToBeMovedCursor Then
                                ' Array.IndexOf returns the lower bound minus one when the item is
                                ' absent, so this is the not-found test that keeps each element in
                                ' the list once.
                                If Array.IndexOf(ChildPointsToBeMoved, TempChild.Parent) = ChildPointsToBeMoved.GetLowerBound(0) - 1 Then
                                    ReDim Preserve ChildPointsToBeMoved(ChildPointsToBeMovedCursor)
                                    ChildPointsToBeMoved(ChildPointsToBeMovedCursor) = TempChild.Parent
                                    ChildPointsToBeMovedCursor += 1
                                Else
                                    'its already in the list, nothing more needs to be done
                                End If
                            Else
                                ' The child list is still empty here, so the parent is added
                                ' without a search.
                                ReDim Preserve ChildPointsToBeMoved(ChildPointsToBeMovedCursor)
                                ChildPointsToBeMoved(ChildPointsToBeMovedCursor) = TempChild.Parent
                                ChildPointsToBeMovedCursor += 1
                            End If
                        End If
                    End If
                Next
            End If

            If ChildPointsToBeMovedCursor Then
                ' Every listed element that is a parent brings its IFSAGUIChild children into
                ' ParentPointsToBeMoved. Continuing the example, P's children C and sibling S give
                ' a parent list of {C, S}, so S's parent end follows P. Elements added here are
                ' not expanded again, so the spread is one level deep.
                For Each temp_element As FSAGUIElement In ChildPointsToBeMoved
                    If GetType(IFSAGUIParent).IsAssignableFrom(temp_element.GetType()) Then
                        Dim TempParent As IFSAGUIParent = temp_element, TempChild As IFSAGUIChild

                        If Not TempParent.Children Is Nothing Then

                            For Each if_temp_element As FSAGUIElement In TempParent.Children.Values
                                If GetType(IFSAGUIChild).IsAssignableFrom(if_temp_element.GetType) Then
                                    TempChild = if_temp_element

                                    If ParentPointsToBeMovedCursor Then
                                        ' Same not-found test as above, so a child already listed,
                                        ' such as a selected one, is not added twice.
                                        If Array.IndexOf(ParentPointsToBeMoved, TempChild) = ParentPointsToBeMoved.GetLowerBound(0) - 1 Then
                                            ReDim Preserve ParentPointsToBeMoved(ParentPointsToBeMovedCursor)
                                            ParentPointsToBeMoved(ParentPointsToBeMovedCursor) = TempChild
                                            ParentPointsToBeMovedCursor += 1
                                        Else
                                            'its already in the list, nothing more needs to be done
                                        End If
                                    Else
                                        ' The parent list is still empty here, so the child is
                                        ' added without a search.
                                        ReDim Preserve ParentPointsToBeMoved(ParentPointsToBeMovedCursor)
                                        ParentPointsToBeMoved(ParentPointsToBeMovedCursor) = TempChild
                                        ParentPointsToBeMovedCursor += 1
                                    End If
                                End If
                            Next
                        End If
                    End If

                Next
            End If


            'End Disconnect Modifier Off

        Else



            'begin disconnect modifier on

            Dim ReparentChildren As New FSAGUIElementCollection(Nothing)

            ' Each selected element is cut from all its links by DisconnectElement and then
            ' relinked only where the link should survive the drag. Newparent holds the parent to
            ' restore and ReparentChildren the children.
            For Each t_element As FSAGUIElement In CurrentSystem.Elements.Values()
                If t_element.Selected Then
                    Dim Newparent As FSAGUIElement = Nothing

                    ' The parent link is kept when the parent is also selected, so both move
                    ' together, or when DriveP is False, so the parent end is not moving. Example:
                    ' one selected element grabbed by its ChildConnectPoint keeps its parent and
                    ' loses its unselected children.
                    If GetType(IFSAGUIChild).IsAssignableFrom(t_element.GetType()) Then
                        Dim TempChild As IFSAGUIChild = t_element
                        If Not TempChild.Parent Is Nothing Then
                            If TempChild.Parent.Selected Or Not DriveP Then
                                Newparent = TempChild.Parent
                            End If
                        End If
                    End If

                    ' The collection is reused for each selected element, so it is emptied before
                    ' this element's children are gathered; otherwise the previous element's
                    ' children would be reattached here.
                    ReparentChildren.Clear()

                    If GetType(IFSAGUIParent).IsAssignableFrom(t_element.GetType()) Then
                        Dim TempParent As IFSAGUIParent = t_element

                        If Not TempParent.Children Is Nothing Then
                            If TempParent.Children.Count > 0 Then


                                For Each inside_element As FSAGUIElement In TempParent.Children.Values

                                    ' A child link survives when that child is selected or when
                                    ' DriveC is False, mirroring the parent rule above.
                                    If inside_element.Selected Or Not DriveC Then
                                        If GetType(IFSAGUIChild).IsAssignableFrom(inside_element.GetType()) Then
                                            ReparentChildren.AddElement(inside_element)
                                        End If
                                    End If

                                Next
                            End If
                        End If
                    End If


                    'disconnect element
                    DisconnectElement(t_element)


                    'reconnect parent if neccessary

                    If Not Newparent Is Nothing Then
                        ' The cast holds because Newparent is set only for elements that implement
                        ' IFSAGUIChild. Adding to the parent's Children as well keeps both sides
                        ' of the link in step.
                        Dim TempChild As IFSAGUIChild = t_element
                        TempChild.Parent = Newparent
                        CType(TempChild.Parent, IFSAGUIParent).Children.AddElement(t_element)
                    End If

                    'reconnect children
                    If Not ReparentChildren.Count = 0 Then
                        ' ReparentChildren is filled only when the element implements
                        ' IFSAGUIParent, so this cast holds; each child gets back both the
                        ' Children entry and its Parent.
                        Dim TempParent As IFSAGUIParent = t_element
                        For Each inside_element As FSAGUIElement In ReparentChildren.Values()
                            TempParent.Children.AddElement(inside_element)
                            Dim TempChild As IFSAGUIChild = inside_element
                            TempChild.Parent = t_element
                        Next
                    End If

                End If
            Next

        End If

        'finally turn this on to keep the child and parent elements in sync so no mouse jumps during play
        CurrentSystem.GUIWillMaintainPositions = True
    End Sub

    ''' <summary>
    ''' On success with at least one image, presses button 12 of tbTop, and on failure releases it,
    ''' in each case only when its state differs. It does this by passing synthesized click
    ''' arguments to tbTop_ButtonClick, and sets Pushed before the call because that handler reads
    ''' it.
    ''' </summary>
    Private Sub munitem_manageimages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles munitem_manageimages.Click
        If CurrentSystem.Call_Image_Manager() Then
            If CurrentSystem.image_list.Count > 0 Then
                If Not tbTop.Buttons(12).Pushed Then
                    Dim eargs As New ToolBarButtonClickEventArgs(tbTop.Buttons(12))
                    eargs.Button.Pushed = True
                    tbTop_ButtonClick(Me, eargs)
                End If
            End If
        Else
            If tbTop.Buttons(12).Pushed Then
                Dim eargs As New ToolBarButtonClickEventArgs(tbTop.Buttons(12))
                eargs.Button.Pushed = False
                tbTop_ButtonClick(Me, eargs)
            End If

            MsgBox("Error Running The Image Manager!")
        End If
    End Sub

    ''' <summary>
    ''' Clearing paletteActive makes cutSelected, copySelected and pasteElements do nothing while
    ''' the property grid has focus.
    ''' </summary>
    Private Sub pgProperties_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pgProperties.Enter
        paletteActive = False
    End Sub

    ''' <summary>
    ''' Any property edit marks the system unsaved and repaints the palette so the change shows.
    ''' </summary>
    Private Sub pgProperties_OPGridValueChanged(ByVal sender As Object, ByVal e As OpenPGrid.OpenPGrid.OPGridValueChangedEventArgs) Handles pgProperties.OPGridValueChanged
        Dirty = True
        pbPalette.Invalidate()
    End Sub

    ''' <summary>
    ''' Rebuilds tbTools: Select and Pan with icons from embedded resources, the tbbLineElements and
    ''' tbbRectLineElements headers, then one button per element class found among the nested types
    ''' of the current system's type. A nested class qualifies when it derives from FSAGUIElement,
    ''' is not abstract, has a parameterless constructor and carries the Serializable flag. A
    ''' throwaway instance supplies its icon and tool tip, and base types are scanned too while
    ''' InheritElementsAttribute allows it.
    ''' </summary>
    Friend Sub SetToolBarButtons()
        Dim MyType As System.Type = CurrentSystem.GetType
        tbTools.SuspendLayout()
        tbTools.Buttons.Clear()
        ' Images are cleared with the buttons because each ImageIndex is taken as Images.Count - 1
        ' right after an Add, which matches only when the list is rebuilt alongside the buttons.
        il_tbTools.Images.Clear()

        Dim temp_ico As System.Drawing.Icon

        temp_ico = New System.Drawing.Icon(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(Me.GetType(), "Select.ico"))

        il_tbTools.Images.Add(temp_ico)
        temp_ico.Dispose()
        tbbSelect.ImageIndex = il_tbTools.Images.Count - 1
        tbTools.Buttons.Add(tbbSelect)

        temp_ico = New System.Drawing.Icon(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(Me.GetType(), "Pan.ico"))
        il_tbTools.Images.Add(temp_ico)
        temp_ico.Dispose()
        tbbPan.ImageIndex = il_tbTools.Images.Count - 1
        tbTools.Buttons.Add(tbbPan)

        tbTools.Buttons.Add(tbbLineElements)
        tbTools.Buttons.Add(tbbRectLineElements)

        Dim sattr As New SerializableAttribute()
        Dim CurType As Type = MyType
        Dim ShouldInherit As Boolean

        Do
            For Each t_type As Type In CurType.GetNestedTypes()
                ' An exception from inspecting or instantiating one type drops only that type's
                ' button, and the scan goes on.
                Try
                    If t_type.IsClass Then
                        If Not t_type.IsPublic Then


                            If GetType(FSAGUIElement).IsAssignableFrom(t_type) Then

                                If Not t_type.IsAbstract Then
                                    If Not t_type.GetConstructor(Type.EmptyTypes) Is Nothing Then
                                        If (t_type.Attributes And Reflection.TypeAttributes.Serializable) = Reflection.TypeAttributes.Serializable Then


                                            Dim btn As New ElementToolBarButton
                                            btn.AttachedElementType = t_type
                                            btn.Style = ToolBarButtonStyle.PushButton

                                            ' The instance is made only to read AssociatedIcon and
                                            ' FriendlyName; it is not added to the system.
                                            Dim t_elem As FSAGUIElement = t_type.Assembly.CreateInstance(t_type.FullName())

                                            temp_ico = t_elem.AssociatedIcon
                                            il_tbTools.Images.Add(temp_ico)
                                            temp_ico.Dispose()
                                            btn.ImageIndex = il_tbTools.Images.Count - 1


                                            btn.ToolTipText = ("Create a new " + t_elem.FriendlyName + ".")

                                            ' Types that are neither LineElement nor
                                            ' ChildRectLineElement pass the checks but get no
                                            ' button. Each button goes directly after its group
                                            ' header, so types found later show before those found
                                            ' earlier.
                                            ' Mono's Insert leaves the button without its tool bar, so it
                                            ' is assigned into its slot again to attach it.
                                            If GetType(LineElement).IsAssignableFrom(t_type) Then
                                                tbTools.Buttons.Insert(tbTools.Buttons.IndexOf(tbbLineElements) + 1, btn)
                                                tbTools.Buttons(tbTools.Buttons.IndexOf(btn)) = btn
                                            ElseIf GetType(ChildRectLineElement).IsAssignableFrom(t_type) Then
                                                tbTools.Buttons.Insert(tbTools.Buttons.IndexOf(tbbRectLineElements) + 1, btn)
                                                tbTools.Buttons(tbTools.Buttons.IndexOf(btn)) = btn
                                            End If

                                        End If


                                    End If

                                End If

                            End If

                        End If
                    End If
                Catch s As Exception
                    'do nothing-can't get reflection to work reliably here.  So the problem is fixed at Object Instantiation.
                End Try
            Next

            ' The attribute is read from the current type only, not inherited, and decides whether
            ' its base type's nested classes are scanned next. Example: if system type A has
            ' InheritParentElements True and derives from B, B's element classes are added as
            ' well, and B's own attribute decides about B's base. The loop ends at the first type
            ' without the attribute, with it False, or not assignable to FSASystem.
            Dim atts() As Object = CurType.GetCustomAttributes(GetType(InheritElementsAttribute), False)
            If atts.Length > 0 Then
                Dim att As InheritElementsAttribute = atts(0)
                ShouldInherit = att.InheritParentElements
            Else
                ShouldInherit = False
            End If

            CurType = CurType.BaseType

        Loop While GetType(FSASystem).IsAssignableFrom(CurType) And ShouldInherit

        GC.Collect()
        tbTools.Refresh()
        tbTools.ResumeLayout(True)

    End Sub

    ''' <summary>
    ''' Select and Pan change State directly. An element button only sets ElementClassType, which
    ''' the LineCreateTool case of CurrentEditState_StateChanging matches against each button's
    ''' AttachedElementType.
    ''' </summary>
    Private Sub tbTools_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbTools.ButtonClick

        If e.Button Is tbbSelect Then
            CurrentEditState.State = EditState.EditStates.SelectTool
        ElseIf e.Button Is tbbPan Then
            CurrentEditState.State = EditState.EditStates.PanTool
        ElseIf GetType(ElementToolBarButton).IsAssignableFrom(e.Button.GetType()) Then
            Dim tobj As ElementToolBarButton = e.Button
            CurrentEditState.ElementClassType = tobj.AttachedElementType

        Else
            MsgBox("Hmm, somebody forgot to implement a button in the ButtonClick routine...")
        End If

    End Sub

    ''' <summary>
    ''' Keeps at most one tool button pressed to match the new edit state. For LineCreateTool it
    ''' looks for the button whose AttachedElementType is the current ElementClassType, so that type
    ''' must already be set when the event is raised and must have a button, or an ArgumentException
    ''' is thrown. An unknown state leaves pushedbutton Nothing, so every button is released.
    ''' </summary>
    Private Sub CurrentEditState_StateChanging(ByVal NewState As EditState.EditStates, ByVal OldState As EditState.EditStates) Handles CurrentEditState.StateChanging

        Dim pushedbutton As ToolBarButton = Nothing

        ' Any change of tool abandons a mouse operation in progress, with its unfinished line.
        DuringMouseOperation = False
        DuringCreateLine = False
        tbTools.SuspendLayout()

        Select Case NewState
            Case EditState.EditStates.SelectTool
                pushedbutton = tbbSelect
            Case EditState.EditStates.PanTool
                pushedbutton = tbbPan
            Case EditState.EditStates.LineCreateTool

                For Each tb As ToolBarButton In tbTools.Buttons
                    If GetType(ElementToolBarButton).IsAssignableFrom(tb.GetType()) Then
                        Dim eb As ElementToolBarButton = tb
                        If eb.AttachedElementType Is CurrentEditState.ElementClassType Then pushedbutton = eb
                    End If
                Next
                If pushedbutton Is Nothing Then Throw New ArgumentException("The selected state has no corrilated button.")

            Case Else
                MsgBox("Hmm, somebody forgot to implement a button in the StateChanging Event....")
        End Select

        ' Pushed is written only when it differs, leaving buttons already in the right state
        ' untouched.
        For Each bt As ToolBarButton In tbTools.Buttons
            If bt Is pushedbutton Then
                If Not bt.Pushed Then
                    bt.Pushed = True
                End If
            Else
                If bt.Pushed Then
                    bt.Pushed = False
                End If

            End If
        Next
        tbTools.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Creates an element of ElementType, adds it to the system and sets both connect points before
    ''' ApplyDefaults. For the casts to hold, ElementType must have a parameterless constructor,
    ''' implement IFSAGUITwinPointObject and derive from FSAGUIElement. The name is chosen after the
    ''' element is already in CurrentSystem.Elements; the undo state is then recorded and the system
    ''' marked unsaved.
    ''' </summary>
    Friend Function CreateLineOrLineRectElement(ByVal ElementType As Type, ByVal Child As PointF, ByVal Parent As PointF) As FSAGUIElement
        Dim newObject As IFSAGUITwinPointObject = ElementType.Assembly.CreateInstance(ElementType.FullName())
        CurrentSystem.Elements.AddElement(newObject)

        newObject.ChildConnectPoint = Child
        newObject.ParentConnectPoint = Parent
        Dim newElement As FSAGUIElement = newObject

        newElement.ApplyDefaults()

        ' Names are FriendlyName plus the lowest free number from 1 up: if X1 and X2 exist the new
        ' element gets X3. NameTaken is True while the candidate is already taken.
        Dim t As Integer = 1
        Dim s As String = newElement.FriendlyName
        Dim newname As String
        Dim NameTaken As Boolean
        Do
            NameTaken = False
            newname = s + t.ToString
            For Each t_element As FSAGUIElement In CurrentSystem.Elements.Values()
                If t_element.Name = newname Then
                    NameTaken = True
                    Exit For
                End If
            Next
            ' t moves past each candidate tested, including the one finally used, so after the
            ' loop newname, not t, holds the chosen number. Gaps are filled: with X1 and X3
            ' present, X2 is chosen.
            t += 1
        Loop While NameTaken = True
        newElement.Name = newname
        SetUndoState()
        Dirty = True
        Return newElement
    End Function

    ''' <summary>
    ''' Works only while paletteActive and something is selected; the empty Then branch means no
    ''' selection does nothing. The undo snapshot is taken before CutElements changes the system,
    ''' and Paste is enabled once the copy buffer holds something.
    ''' </summary>
    Private Sub cutSelected()
        If paletteActive Then
            If getSelectedElements() Is Nothing Then
            Else
                ResetState()
                SetUndoState()
                pnMainStatus.Text = "Cut Elements"
                CurrentSystem.CutElements()


                If Not CurrentSystem.CopyBuffer Is Nothing Then
                    tbbPaste.Enabled = True
                End If
                pbPalette.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as cutSelected, but the elements stay in place; it returns early when nothing
    ''' is selected.
    ''' </summary>
    Private Sub copySelected()
        If paletteActive Then
            If getSelectedElements() Is Nothing Then Exit Sub

            ResetState()
            SetUndoState()
            pnMainStatus.Text = "Copy Elements"
            CurrentSystem.CopyElements()
            If Not CurrentSystem.CopyBuffer Is Nothing Then
                tbbPaste.Enabled = True
            End If
            pbPalette.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Clears the selection and, when the copy buffer is not Nothing, records undo and sets
    ''' DuringPasteOperation. Nothing is placed yet: placement waits for the target point the status
    ''' text asks for, the upper left corner of the bounding rectangle for several elements or the
    ''' downstream end for one.
    ''' </summary>
    Private Sub pasteElements()
        If paletteActive Then
            ResetState()
            SelectElement(Nothing, True, True)
            If Not CurrentSystem.CopyBuffer Is Nothing Then
                SetUndoState()
                DuringPasteOperation = True

                If CurrentSystem.CopyBuffer.Count > 1 Then
                    pnMainStatus.Text = "Paste Elements- Select a Target Point for the uper left corner of the bounding rectangle"
                Else
                    pnMainStatus.Text = "Paste Element- Select a Target Point for the downstream end"
                End If
            End If
            pbPalette.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Dispatches top tool bar clicks. Cut, Copy and Paste set paletteActive True around the call
    ''' so those routines run from the tool bar, then leave it False whatever it was before.
    ''' </summary>
    Private Sub tbTop_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbTop.ButtonClick
        If e.Button Is tbbNew Then
            If SaveBeforeContinuing() Then
                CreateNewSystem(True, True, Nothing)
                RefreshFormTitle()
            End If
        ElseIf e.Button Is tbbUndo Then
            Undo()
        ElseIf e.Button Is tbbRedo Then
            Redo()
        ElseIf e.Button Is tbbSave Then
            ' With SystemFileName empty or Nothing, SaveFile prompts for a name; otherwise it
            ' saves in place without asking.
            If SaveFile(SystemFileName, False) Then
                MsgBox("File Saved Sucessfully", MsgBoxStyle.Information, "QUALEZA 2009")
            End If

        ElseIf e.Button Is tbbOpen Then
            LoadFile()
        ElseIf e.Button Is tbbPrint Then
            mnuPrintLayout_Click(Me, EventArgs.Empty)
        ElseIf e.Button Is tbbCut Then
            paletteActive = True
            cutSelected()
            paletteActive = False
        ElseIf e.Button Is tbbCopy Then
            paletteActive = True
            copySelected()
            paletteActive = False
        ElseIf e.Button Is tbbPaste Then
            paletteActive = True
            pasteElements()
            paletteActive = False
        ElseIf e.Button Is tbbBgimg Then
            ' The button's Pushed state decides whether background images are drawn and which
            ' image the button shows.
            If e.Button.Pushed Then

                CurrentSystem.image_list.draw_bg_images = True
                e.Button.ImageIndex = 11
            Else
                CurrentSystem.image_list.draw_bg_images = False
                e.Button.ImageIndex = 10

            End If
            pbPalette.Invalidate()
        ElseIf e.Button Is tbbHelp Then
            call_help()
        End If

    End Sub

    ''' <summary>
    ''' The scroll value becomes PanFactor X directly while Y is kept, so the pan is in the scroll
    ''' bar's units; the change marks the system unsaved.
    ''' </summary>
    Private Sub hscrPan_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hscrPan.Scroll
        CurrentSystem.PanFactor = New PointF(e.NewValue, CurrentSystem.PanFactor.Y)
        Dirty = True
        pbPalette.Refresh()
    End Sub

    ''' <summary>
    ''' Same as the horizontal handler, for the Y axis.
    ''' </summary>
    Private Sub vscrPan_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles vscrPan.Scroll
        CurrentSystem.PanFactor = New PointF(CurrentSystem.PanFactor.X, e.NewValue)
        Dirty = True
        pbPalette.Refresh()
    End Sub

    ''' <summary>
    ''' Zooms about the mouse pointer. The multiplier scales by ZoomFactorBase raised to Delta /
    ''' WheelDelta, so one forward notch with Delta equal to WheelDelta multiplies by ZoomFactorBase
    ''' and one backward notch divides by it. Results below 0.0625 or above 16 only beep. Otherwise
    ''' the view is panned to centre the point under the pointer and the cursor is moved back onto
    ''' it.
    ''' </summary>
    Private Sub pbPalette_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPalette.MouseWheel
        Dim newmult As Single
        newmult = CurrentSystem.ScaleMultiplier * (ZoomFactorBase ^ (e.Delta / WheelDelta))

        ' Captured before the scale changes, so it is the point under the pointer at the old zoom.
        Dim t_zoomcenter As PointF = CurrentSystem.ScalePointToSyxtel(e.X, e.Y)

        If newmult < (0.125 / 2) Then
            Beep()
        ElseIf newmult > 16 Then
            Beep()
        Else
            Dim t_panfactor As PointF = t_zoomcenter
            With t_panfactor
                CurrentSystem.PanFactor = t_panfactor

                CurrentSystem.ScaleMultiplier = newmult

                ' The difference between the palette's corners in system coordinates is the
                ' visible extent at the new scale; subtracting half of it from the zoom point
                ' makes that point the centre of the view.
                Dim t_topleft As PointF = CurrentSystem.ScalePointToSyxtel(0, 0)
                Dim t_bottomrite As PointF = CurrentSystem.ScalePointToSyxtel(pbPalette.Width, pbPalette.Height)

                'set the panfactor so that your pointer is in the center rather than the uppper left hand corner
                .X = .X - ((t_bottomrite.X - t_topleft.X) / 2)
                .Y = .Y - ((t_bottomrite.Y - t_topleft.Y) / 2)


                'stops the pointer from going out of bounds when near a corner

                If .X < hscrPan.Minimum Then .X = hscrPan.Minimum
                ' Clamping to the scroll ranges keeps the pan within them near the edges, where
                ' the zoom point is then no longer centred.
                If .Y < vscrPan.Minimum Then .Y = vscrPan.Minimum
                If .X > hscrPan.Maximum Then .X = hscrPan.Maximum
                If .Y > vscrPan.Maximum Then .Y = vscrPan.Maximum

                ' The scroll bars and PanFactor get the same clamped values so they stay in step.
                hscrPan.Value = CInt(.X)
                vscrPan.Value = CInt(.Y)
                CurrentSystem.PanFactor = t_panfactor

                ' The zoom point is mapped back to palette pixels as (point - PanFactor) *
                ' ScaleMultiplier. Example: point (500, 300), pan (300, 150) and multiplier 2 give
                ' pixel (400, 300), the centre of an 800 by 600 palette, where the cursor is then
                ' placed.
                t_zoomcenter.X = t_zoomcenter.X - CurrentSystem.PanFactor.X
                t_zoomcenter.Y = t_zoomcenter.Y - CurrentSystem.PanFactor.Y
                t_zoomcenter.X = t_zoomcenter.X * CurrentSystem.ScaleMultiplier
                t_zoomcenter.Y = t_zoomcenter.Y * CurrentSystem.ScaleMultiplier

                System.Windows.Forms.Cursor.Position = pbPalette.PointToScreen(New Point(t_zoomcenter.X, t_zoomcenter.Y))


                pbPalette.Invalidate()
                ' SetZoom repeats the range check, stores the multiplier again and resizes the
                ' scroll bars for it.
                SetZoom(newmult)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Stores a multiplier between 0.0625 and 16 and rescales both scroll bars with it; outside
    ''' that range it beeps and changes nothing. Maximum is the extent constant times the
    ''' multiplier, while SmallChange and LargeChange are 10 and 100 times it, rounded up so they
    ''' stay at least 1. Example: 0.0625 gives SmallChange 1 and LargeChange 7, and 2 gives 20 and
    ''' 200.
    ''' </summary>
    Friend Sub SetZoom(ByVal ZoomValue As Single)
        Dim t_mult As Single = ZoomValue
        If t_mult < (0.125 / 2) Then
            Beep()
        ElseIf t_mult > 16 Then
            Beep()
        Else
            CurrentSystem.ScaleMultiplier = t_mult

            With vscrPan
                .Maximum = CInt(Math.Ceiling(MaximumYExtent * t_mult))
                .SmallChange = CInt(Math.Ceiling(10 * t_mult))
                .LargeChange = CInt(Math.Ceiling(100 * t_mult))
            End With
            With hscrPan
                .Maximum = CInt(Math.Ceiling(MaximumXExtent * t_mult))
                .SmallChange = CInt(Math.Ceiling(10 * t_mult))
                .LargeChange = CInt(Math.Ceiling(100 * t_mult))
            End With

            Dirty = True
            pbPalette.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Saves CurrentSystem with an instance of the system's PreferedSaver type and returns True
    ''' only when SaveFSASystem reports success. With no saver type it warns and returns False. The
    ''' user is asked for a name when FileName is empty or Nothing or PromptUser is True; otherwise
    ''' FileName is used as given. The selection is cleared before and after saving, and the outer
    ''' Finally resets the status bar on every exit.
    ''' </summary>
    Friend Function SaveFile(ByVal FileName As String, ByVal PromptUser As Boolean) As Boolean
        Dim ValidatedFileName As String = ""
        Me.SetStatusBarText("Saving File...")

        Try
            Dim saver_tp As Type = CurrentSystem.PreferedSaver
            If saver_tp Is Nothing Then
                MsgBox("Was unable to find a suitable save filter. Use export to save your file to another format.")
                ' Exit Function returns the default False, and the outer Finally still resets the
                ' status bar.
                Exit Function
            End If

            Dim saver As SWMMIO.Saver
            saver = saver_tp.Assembly.CreateInstance(saver_tp.FullName())

            Try
                SelectElement(Nothing, True, True)

                If FileName = "" Or FileName Is Nothing Or PromptUser = True Then

                    ' Loops until a name is accepted. The dialog's own overwrite prompt is off, so
                    ' existing files are asked about below: Yes keeps the name, No (the default
                    ' button) empties it and shows the dialog again, and Cancel returns False.
                    While ValidatedFileName = ""

                        csdSave.DefaultExt = saver.FileExtension
                        csdSave.Filter = saver.Filter
                        csdSave.CheckPathExists = True
                        csdSave.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                        csdSave.AddExtension = False
                        csdSave.OverwritePrompt = False
                        csdSave.ShowHelp = False
                        csdSave.ValidateNames = True

                        If csdSave.ShowDialog(Me) <> Windows.Forms.DialogResult.Cancel Then
                            ValidatedFileName = csdSave.FileName
                        Else
                            Return False
                        End If

                        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

                        ' A name without an extension gets the saver's. Example: "plan" becomes
                        ' "plan." plus FileExtension, and "plan.", which has no extension but
                        ' already ends in a dot, gets FileExtension alone. A saver with an empty
                        ' FileExtension leaves the name as typed.
                        If IO.Path.HasExtension(ValidatedFileName) = False And saver.FileExtension.Length > 0 Then
                            If IO.Path.GetFileName(ValidatedFileName).IndexOf("."c) = -1 Then ValidatedFileName += "."c
                            ValidatedFileName += saver.FileExtension
                        End If


                        If IO.File.Exists(ValidatedFileName) Then
                            Select Case MessageBox.Show("That file already exists. Would you like to overwrite?", "Save File", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                                Case Windows.Forms.DialogResult.Cancel
                                    Return False

                                Case Windows.Forms.DialogResult.No
                                    ValidatedFileName = ""

                                Case Windows.Forms.DialogResult.Yes
                                    'ok
                            End Select
                        End If

                    End While


                Else

                    If Not (FileName = "" Or FileName Is Nothing) Then
                        ValidatedFileName = FileName
                    End If
                End If

                ' Only a successful save records the file name and clears Dirty; a failed one
                ' keeps the old name and leaves the system marked unsaved.
                Dim filesaved As Boolean = saver.SaveFSASystem(ValidatedFileName, CurrentSystem)
                If filesaved Then
                    SystemFileName = ValidatedFileName


                    RefreshFormTitle()
                    Dirty = False
                Else


                    Dirty = True
                    RefreshFormTitle()

                End If
                SelectElement(Nothing, True, True)

                Return filesaved

            Catch ex As Exception
                ' Any exception raised while prompting or saving is caught here and reported as an
                ' unsaved file; the inner Finally restores the default cursor either way.
                MsgBox("An error occured while saving your file. You data was not saved.")
                Return False
            Finally
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End Try
        Finally
            Me.ResetStatusBar()
        End Try

    End Function


#End Region

End Class
