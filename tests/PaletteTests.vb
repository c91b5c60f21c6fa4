Imports Xunit
Imports TELRORIA

''' <summary>
''' Drives the main window's drawing palette with simulated mouse events, tool clicks and Edit menu
''' items. It also checks the system's click targeting, disconnecting, cut and paste, and the
''' coefficient editor dialogs directly.
''' </summary>
Public Class PaletteTests

    ''' <summary>
    ''' These flags reach protected members such as OnMouseDown and OnButtonClick, and private
    ''' fields such as Dirty.
    ''' </summary>
    Private Const Hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    ' The main window as Startup shows it. is_loading keeps the first sewer from asking about the
    ' outfall.
    Private Shared Function MainWindow() As Form
        Dim MainForm As Form = Networks.MainWindow()
        Networks.CurrentSystem(MainForm).is_loading = True
        Return MainForm
    End Function

    Private Shared Function Elements(ByVal MainForm As Form) As List(Of QUALEZASystem.ManholeSewer)
        ' Every element these tests create is a ManholeSewer, so the cast holds.
        Return Networks.CurrentSystem(MainForm).Elements.Values.Cast(Of QUALEZASystem.ManholeSewer).ToList
    End Function

    ' What the left button sends the palette, in its pixels.
    Private Shared Sub Mouse(ByVal MainForm As Form, ByVal Happening As String, ByVal X As Integer, ByVal Y As Integer)
        Dim Palette As Control = MainForm.Controls.Find("pbPalette", True)(0)
        ' OnMouseDown, OnMouseMove and OnMouseUp are protected, so they are invoked through
        ' reflection with a one-click left-button event. The palette's handlers then run as if the
        ' user had clicked there.
        GetType(Control).GetMethod("OnMouse" & Happening, Hidden).Invoke(Palette, New Object() {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
    End Sub

    ''' <summary>
    ''' A drag is Down at the start, Move to the end, then Up at the end.
    ''' </summary>
    Private Shared Sub Drag(ByVal MainForm As Form, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        Mouse(MainForm, "Down", X1, Y1)
        Mouse(MainForm, "Move", X2, Y2)
        Mouse(MainForm, "Up", X2, Y2)
    End Sub

    Private Shared Sub ChooseManholeSewerTool(ByVal MainForm As Form)
        Dim Tools As ToolBar = CType(MainForm.Controls.Find("tbTools", True)(0), ToolBar)
        ' The manhole-sewer tool is found by the runtime type name of its button.
        Dim Button As ToolBarButton = Tools.Buttons.Cast(Of ToolBarButton).First(Function(b) b.GetType.Name = "ElementToolBarButton")
        ' OnButtonClick is protected; invoking it raises ButtonClick, which chooses the tool as a
        ' real click would.
        GetType(ToolBar).GetMethod("OnButtonClick", Hidden).Invoke(Tools, New Object() {New ToolBarButtonClickEventArgs(Button)})
    End Sub

    ' Opens the Edit menu (which enables its items) and clicks one if asked.
    Private Shared Function EditMenu(ByVal MainForm As Form, Optional ByVal Click As String = Nothing) As Menu.MenuItemCollection
        Dim Edit As MenuItem = MainForm.Menu.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = "&Edit")
        Edit.PerformSelect()
        ' The click comes after the select, so it acts on the item states the menu has just set.
        If Click IsNot Nothing Then Edit.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = Click).PerformClick()
        Return Edit.MenuItems
    End Function

    <Fact>
    Public Sub PaletteDrawsSewersByDragAndByClickClickAndSnapsTheSecondAsChild()
        Dim MainForm As Form = MainWindow()
        Try
            ChooseManholeSewerTool(MainForm)
            ' The drag's start becomes the child point and its end the parent point.
            Drag(MainForm, 100, 100, 200, 140)
            Dim First As QUALEZASystem.ManholeSewer = Elements(MainForm).Single
            ' The new system is panned to (1, 1) at scale 1.
            Assert.Equal(New PointF(101, 101), First.ChildConnectPoint)
            Assert.Equal(New PointF(201, 141), First.ParentConnectPoint)

            ' One sewer was made without Shift, so the select tool is back: a drag only moves it.
            Drag(MainForm, 150, 120, 150, 220)
            Assert.Single(Elements(MainForm))
            ' (150, 120) maps to (151, 121), which lies on the line from (101, 101) to (201, 141).
            ' The drag therefore grabs the body and moves it 100 down, taking the child point to
            ' (101, 201).
            Assert.Equal(New PointF(101, 201), First.ChildConnectPoint)

            ChooseManholeSewerTool(MainForm)
            ' Click-click drawing: the first click fixes the child point at (301, 61). The second
            ' click at (102, 201) lands by First's child point, so the new sewer's parent end
            ' snaps there and First becomes its parent.
            Mouse(MainForm, "Down", 300, 60)
            Mouse(MainForm, "Up", 300, 60)
            Mouse(MainForm, "Move", 200, 80)
            Mouse(MainForm, "Down", 102, 201)
            Mouse(MainForm, "Up", 102, 201)
            Dim Second As QUALEZASystem.ManholeSewer = Elements(MainForm).Single(Function(e) e IsNot First)
            Assert.Equal(New PointF(301, 61), Second.ChildConnectPoint)
            Assert.Same(First, Second.Parent)
        Finally
            MainForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PastedSewerLandsAtTheNextClick()
        Dim MainForm As Form = MainWindow()
        Try
            ChooseManholeSewerTool(MainForm)
            Drag(MainForm, 100, 100, 200, 140)
            EditMenu(MainForm, "Copy")
            ' Paste only arms placement; nothing is added until the palette is clicked.
            EditMenu(MainForm, "Paste")
            Assert.Single(Elements(MainForm))

            Mouse(MainForm, "Down", 400, 300)
            Mouse(MainForm, "Up", 400, 300)
            Dim Pasted As QUALEZASystem.ManholeSewer = Elements(MainForm).Single(Function(e) e.Selected)
            Assert.Equal(2, Elements(MainForm).Count)
            ' The copy's parent point goes to the click (401, 301). Its child keeps the original
            ' offset of (-100, -40), landing at (301, 261).
            Assert.Equal(New PointF(401, 301), Pasted.ParentConnectPoint)
            Assert.Equal(New PointF(301, 261), Pasted.ChildConnectPoint)
        Finally
            MainForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub UndoRedoAndCheckpointRestoreTheSystemAndTheEditMenuFollows()
        Dim MainForm As Form = MainWindow()
        Try
            ChooseManholeSewerTool(MainForm)
            Drag(MainForm, 100, 100, 200, 140)
            Dim Name As String = Elements(MainForm).Single.Name
            ' The checkpoint is taken before the delete, so restoring it later brings the sewer
            ' back.
            EditMenu(MainForm, "&Checkpoint")
            EditMenu(MainForm, "Select &All")
            EditMenu(MainForm, "&Delete")
            Assert.Empty(Elements(MainForm))

            Dim Items As Menu.MenuItemCollection = EditMenu(MainForm)
            ' Right after the delete, only Undo is available.
            Assert.True(Items.Cast(Of MenuItem).First(Function(m) m.Text = "&Undo").Enabled)
            Assert.False(Items.Cast(Of MenuItem).First(Function(m) m.Text = "&Redo").Enabled)
            EditMenu(MainForm, "&Undo")
            Assert.Equal(Name, Elements(MainForm).Single.Name)
            ' The system is still changed, so closing it asks to save.
            Dim Dirty As Reflection.FieldInfo = MainForm.GetType.GetField("Dirty", Hidden)
            ' Dirty is a private field; undoing a change does not mark the system as saved.
            Assert.True(CBool(Dirty.GetValue(MainForm)))

            Assert.True(EditMenu(MainForm).Cast(Of MenuItem).First(Function(m) m.Text = "&Redo").Enabled)
            EditMenu(MainForm, "&Redo")
            ' Redo repeats the delete.
            Assert.Empty(Elements(MainForm))

            ' Restoring the checkpoint changes a system just saved.
            Dirty.SetValue(MainForm, False)
            EditMenu(MainForm, "R&estore From Checkpoint")
            Assert.Equal(Name, Elements(MainForm).Single.Name)
            Assert.True(CBool(Dirty.GetValue(MainForm)))

            ' A sewer moved after an undo is a new change: it is undone, not redone.
            ChooseManholeSewerTool(MainForm)
            ' A second sewer is drawn and then undone, leaving Redo available. The move of the
            ' restored sewer that follows must clear it.
            Drag(MainForm, 300, 100, 400, 140)
            EditMenu(MainForm, "&Undo")
            Drag(MainForm, 150, 120, 150, 220)
            Items = EditMenu(MainForm)
            Assert.True(Items.Cast(Of MenuItem).First(Function(m) m.Text = "&Undo").Enabled)
            Assert.False(Items.Cast(Of MenuItem).First(Function(m) m.Text = "&Redo").Enabled)
        Finally
            MainForm.Dispose()
        End Try
    End Sub

    ' A new system with no rainfall yet.
    Private Shared Function NewSystem() As QUALEZASystem
        ' Empty strings leave the return period and depth unset, as in a new system.
        Return Networks.NewSystem(returnPeriod:="", oneHourDepth:="")
    End Function

    <Fact>
    Public Sub ClickTargetPrefersTheNearestHitAndCanAskOnlyForChildPoints()
        Dim Sys As QUALEZASystem = NewSystem()
        ' A runs from its parent (0, 0) to its child (100, 0). B's child (-4, 3) is about 5.8 from
        ' (1, 0), while A's parent is 1 away.
        Dim A As QUALEZASystem.ManholeSewer = Networks.AddSewer(Sys, New PointF(0, 0), New PointF(100, 0))
        Dim B As QUALEZASystem.ManholeSewer = Networks.AddSewer(Sys, New PointF(-100, 50), New PointF(-4, 3))

        ' (50, 5) lies 5 off A's line and hits its body; (50, 30) is too far off and hits nothing.
        Assert.Equal(ClickTarget.ClickPoints.Body, Sys.GetClickTarget(New PointF(50, 5)).TargetPoint)
        Assert.Equal(ClickTarget.ClickPoints.None, Sys.GetClickTarget(New PointF(50, 30)).TargetPoint)
        ' (98, 3) is about 3.6 from A's child point, and the point wins over the body it also lies
        ' on.
        Dim Hit As ClickTarget = Sys.GetClickTarget(New PointF(98, 3))
        Assert.Same(A, Hit.TargetElement)
        Assert.Equal(ClickTarget.ClickPoints.ChildConnectPoint, Hit.TargetPoint)
        ' At (1, 0) A's parent point is nearer, but a line started there snaps to B's child point.
        Hit = Sys.GetClickTarget(New PointF(1, 0))
        Assert.Same(A, Hit.TargetElement)
        Assert.Equal(ClickTarget.ClickPoints.ParentConnectPoint, Hit.TargetPoint)
        ' With True only child points count: B's is about 5.8 away and A's about 99, so B wins.
        Hit = Sys.GetClickTarget(New PointF(1, 0), True)
        Assert.Same(B, Hit.TargetElement)
        Assert.Equal(ClickTarget.ClickPoints.ChildConnectPoint, Hit.TargetPoint)
    End Sub

    <Fact>
    Public Sub DisconnectingAMiddleSewerCutsItsParentAndChildLinks()
        Dim Sys As QUALEZASystem = NewSystem()
        Dim Outfall As QUALEZASystem.ManholeSewer = Networks.AddSewer(Sys, New PointF(0, 0), New PointF(100, 0))
        Dim Middle As QUALEZASystem.ManholeSewer = Networks.AddSewer(Sys, New PointF(100, 0), New PointF(200, 0))
        Dim Upstream As QUALEZASystem.ManholeSewer = Networks.AddSewer(Sys, New PointF(200, 0), New PointF(300, 0))
        ' RefreshConnections joins pairs whose points coincide, for example Middle's parent point
        ' (100, 0) with Outfall's child point.
        Sys.RefreshConnections()
        Assert.Same(Middle, Upstream.Parent)

        ' Disconnecting cuts the links in both directions, as the four assertions below check.
        Sys.DisconnectElement(Middle)

        Assert.Null(Middle.Parent)
        Assert.Null(Upstream.Parent)
        Assert.Equal(0, Middle.Children.Count)
        Assert.Equal(0, Outfall.Children.Count)
    End Sub

    <Fact>
    Public Sub CutSewersArePastedWithTheirBoundsCornerAtThePoint()
        Dim Sys As QUALEZASystem = NewSystem()
        Dim Kept As QUALEZASystem.ManholeSewer = Networks.AddSewer(Sys, New PointF(0, 0), New PointF(10, 0))
        Dim Lower As QUALEZASystem.ManholeSewer = Networks.AddSewer(Sys, New PointF(100, 50), New PointF(150, 80))
        Dim Upper As QUALEZASystem.ManholeSewer = Networks.AddSewer(Sys, New PointF(150, 80), New PointF(120, 20))
        ' Lower and Upper meet at (150, 80) and become connected; Kept stays unselected, so the
        ' cut leaves it.
        Sys.RefreshConnections()
        Lower.Selected = True
        Upper.Selected = True

        Sys.CutElements()
        Assert.Same(Kept, Sys.Elements.Values.Cast(Of QUALEZASystem.ManholeSewer).Single)

        Sys.PasteElements(New PointF(500, 500))
        ' Both pastes use the same cut, so each adds another copy of the pair: four sewers in all.
        Sys.PasteElements(New PointF(700, 500))
        Dim Pasted As List(Of QUALEZASystem.ManholeSewer) = Sys.Elements.Values.Cast(Of QUALEZASystem.ManholeSewer).Where(Function(e) e IsNot Kept).ToList
        Assert.Equal(4, Pasted.Count)
        ' The cut pair spans (100, 20) to (150, 80); each paste moves that corner to its point.
        Assert.Contains(Pasted, Function(e) e.ParentConnectPoint = New PointF(500, 530) AndAlso e.ChildConnectPoint = New PointF(550, 560))
        ' Upper's points (150, 80) and (120, 20) keep their offsets from the corner (100, 20),
        ' landing at (750, 560) and (720, 500) for a paste at (700, 500).
        Assert.Contains(Pasted, Function(e) e.ParentConnectPoint = New PointF(750, 560) AndAlso e.ChildConnectPoint = New PointF(720, 500))
        Assert.True(Pasted.All(Function(e) e.Selected))
    End Sub

    <Fact>
    Public Sub BendEditorTurnsNinetyDegreesIntoItsFlatBottomCoefficient()
        Dim Dialog As New dlgBendEditor
        ' 1.32145 is the flat-bottom loss of a 90 degree bend; it is shown and returned as 1.32.
        Dialog.import(1.32145)
        ' The exported value is compared to 5 decimal places, so it must be exactly the rounded
        ' 1.32.
        Assert.Equal(1.32, Dialog.export, 5)
        Dialog.Dispose()
    End Sub

    <Fact>
    Public Sub LateralEditorGivesTheMainLineLossAtFortyFiveDegreesAndNoneForALateral()
        Dim Dialog As New dlgLateralEditor
        Dialog.import(0.4375)
        ' 0.4375 is exported rounded to two decimals, as 0.44.
        Assert.Equal(0.44, Dialog.export, 5)
        Dialog.import(0)
        ' A zero loss stays exactly 0 on export.
        Assert.Equal(0.0, Dialog.export)
        Dialog.Dispose()
    End Sub

    <Fact>
    Public Sub VelocityEditorStartsAPavedGutterAtItsSlope()
        Dim Dialog As New dlgVelEditor
        Dim Velocity, Slope As Double
        ' No velocity yet: the paved coefficient 20 at a 4% slope gives 20 * 0.2 = 4 fps.
        Dialog.import(0, 0.04)
        Dialog.export(Velocity, Slope)
        Assert.Equal(4.0, Velocity, 5)
        ' The slope passes through unchanged.
        Assert.Equal(0.04, Slope, 5)
        Dialog.Dispose()
    End Sub

    <Fact>
    Public Sub ManningEditorGivesTheChosenMaterialsValueAsShown()
        Dim Dialog As New dlgManning
        CType(Dialog.Controls.Find("lstDefaultValues", True)(0), ListBox).SelectedItem = "Brickwork: Glazed - 0.013"
        ' Export returns the number written at the end of the chosen entry's text.
        Assert.Equal(0.013, Dialog.export)
        Dialog.Dispose()
    End Sub

    ' A colour editor's drop-down opened while another editor's still waits (a second "..." clicked)
    ' shows the second editor's control, so the chosen value goes to the second property.
    <Fact>
    Public Sub SecondDropDownOpenedWhileTheFirstWaitsShowsItsOwnControl()
        Dim MainForm As Form = MainWindow()
        Try
            Dim Grid As OpenPGrid.OpenPGrid = CType(MainForm.Controls.Find("pgProperties", True)(0), OpenPGrid.OpenPGrid)
            Dim First As New Label, Second As New Label
            Dim SecondShown As Boolean
            ' Both WinForms timers tick on the UI thread. They can only fire because
            ' DropDownControl(First) keeps pumping messages while it waits.
            Dim OpenSecond As New Timer With {.Interval = 200}, Look As New Timer With {.Interval = 200}
            AddHandler OpenSecond.Tick, Sub()
                                            OpenSecond.Stop()
                                            Look.Start()
                                            ' Look is started before the second drop-down opens,
                                            ' so it fires while that one is waiting.
                                            Grid.DropDownControl(Second)
                                        End Sub
            AddHandler Look.Tick, Sub()
                                      Look.Stop()
                                      ' Second counts as shown only if it has been given a visible
                                      ' parent. CloseDropDown then ends the waits so both calls
                                      ' return.
                                      SecondShown = Second.Parent IsNot Nothing AndAlso Second.Parent.Visible
                                      Grid.CloseDropDown()
                                  End Sub
            ' The timer must start before the blocking call below, since nothing after it runs
            ' until the drop-down closes.
            OpenSecond.Start()
            Grid.DropDownControl(First)
            OpenSecond.Dispose()
            Look.Dispose()
            ' SecondShown is checked only after both drop-downs have closed and the call has
            ' returned.
            Assert.True(SecondShown)
        Finally
            MainForm.Dispose()
        End Try
    End Sub

End Class
