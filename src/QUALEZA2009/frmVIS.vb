' Declares the main editing window as a partial Windows Forms class: a status bar, two toolbars
' with image lists, File and Edit menus, toolbox panels, pan scrollbars and a palette panel. It
' also holds the editing state: the current system, mouse and drag flags, multi-select point
' arrays, in-memory undo, redo and checkpoint streams, file name and dirty flag. The constructor
' builds the controls first, then turns off automatic scaling and creates the module manager, edit
' state and status stack. Dispose releases the designer's component container before the base form
' is disposed.
Imports TELRORIAObjects
Imports OpenPGrid
Imports FSAGUIExtensions

Partial Friend Class frmVIS
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods in this class handle these controls' events through Handles clauses;
    ''' InitializeComponent creates and configures every control declared here.
    ''' </summary>
    Friend WithEvents sbMain As System.Windows.Forms.StatusBar
    Friend WithEvents tbTop As System.Windows.Forms.ToolBar
    Friend WithEvents il_tbTop As System.Windows.Forms.ImageList
    Friend WithEvents il_tbTools As System.Windows.Forms.ImageList
    Friend WithEvents tbbNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbTools As System.Windows.Forms.ToolBar
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents TopMenus As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents pnMainStatus As System.Windows.Forms.StatusBarPanel
    Friend WithEvents mnuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUndo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRedo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuChkPoint As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRestoreChkPoint As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSepEdit1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents tbbOpen As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbTopSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbPrint As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbCut As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbCopy As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbPaste As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbTopSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbUndo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbRedo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbTopSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbHelp As System.Windows.Forms.ToolBarButton
    Friend WithEvents pnlToolBox As System.Windows.Forms.Panel
    Friend WithEvents pnlToolBoxToolBar As System.Windows.Forms.Panel
    Friend WithEvents pnlToolBoxLabel As System.Windows.Forms.Panel
    Friend WithEvents hscrPan As System.Windows.Forms.HScrollBar
    Friend WithEvents vscrPan As System.Windows.Forms.VScrollBar
    Friend WithEvents pnlPalette As System.Windows.Forms.Panel

    Dim paletteActive As Boolean
    Private CurrentSystem As FSASystem
    Private CurrentMouseState As MouseState


    Private DuringMouseOperation As Boolean
    Private DuringPasteOperation As Boolean
    Private DisplaySelectionBox As Boolean
    Private DuringMoveDrag As Boolean
    Private DuringCreateLine As Boolean
    Private ClickClickStartPoint As System.Drawing.Point
    Private StartedOnChild As Boolean

    'multiselect
    Private DragSelectedCount As Integer
    ''' <summary>
    ''' Each array of twin-point objects is paired with its own Integer cursor field, one set for
    ''' child points and one for parent points.
    ''' </summary>
    Private ChildPointsToBeMoved() As IFSAGUITwinPointObject
    Private ChildPointsToBeMovedCursor As Integer
    Private ParentPointsToBeMoved() As IFSAGUITwinPointObject
    Private ParentPointsToBeMovedCursor As Integer

    ''' <summary>
    ''' Editing history is kept in memory streams rather than files. BufferHoldsRedo is a separate
    ''' flag kept beside UndoBuffer, and CheckpointBuffer is kept apart from both undo streams.
    ''' </summary>
    Private UndoBuffer As System.IO.MemoryStream
    Private BufferHoldsRedo As Boolean
    Private SecondaryUndoBuffer As System.IO.MemoryStream
    Private CheckpointBuffer As System.IO.MemoryStream

    Private MyModuleManager As ModuleManager
    ''' <summary>
    ''' Starts as an empty string, because RefreshFormTitle reads its Length.
    ''' </summary>
    Private SystemFileName As String = ""
    Private Dirty As Boolean

    Private InitalSystem As FSASystem
    Private InitalFilename As String


    Private UsedMultiCreate As Boolean

    Private WarningsAreErrors As Boolean

    Private ModelRunningForm As frmModelStatus

    Private StatusStack As System.Collections.Stack

    ''' <summary>
    ''' Each step runs in order once per form instance, and nothing here loads a system or a file.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Startup sizes this window to the screen, so the font-based scaling on Load must not
        ' widen it past the screen's edge.
        Me.AutoScaleMode = AutoScaleMode.None

        ' These objects are created after InitializeComponent, so the controls already exist when
        ' they are made.
        MyModuleManager = New ModuleManager
        CurrentEditState = New EditState
        StatusStack = New System.Collections.Stack
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The flag is True only on an explicit Dispose call. When this runs from the finalizer,
        ' the managed component container is left alone, since it may already have been finalized.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base Form call runs whether or not disposing is True, so the form's own handle and
        ' resources are released in both cases.
        MyBase.Dispose(disposing)
    End Sub

End Class
