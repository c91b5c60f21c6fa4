' Lists the IFSAModuleClass objects handed to PopulateList in a bound list box so the user can
' pick one, so PopulateList must run before the form is shown. Pressing cmdOk or double-clicking
' an item stores the selection in SelectedModule and sets the OK result, which ends a modal
' ShowDialog. Button1 clears SelectedModule and returns Cancel.
Option Strict On
Option Explicit On

Imports FSAGUIExtensions
Friend Class frmModuleList
    Dim MyModules() As IFSAModuleClass
    Public SelectedModule As IFSAModuleClass

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        TrySelected()
    End Sub
    Friend Sub PopulateList(ByVal Modules() As IFSAModuleClass)
        MyModules = Modules
        Me.lstModules.Items.Clear()
        Me.lstModules.DataSource = MyModules
        ' Each entry shows the module's FriendlyName property as its text, and its Reference
        ' property serves as the item value.
        Me.lstModules.DisplayMember = "FriendlyName"
        Me.lstModules.ValueMember = "Reference"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.SelectedModule = Nothing
    End Sub

    Private Sub lstModules_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstModules.DoubleClick
        TrySelected()
    End Sub
    Private Sub TrySelected()
        ' With nothing selected, DialogResult is left untouched, so the dialog stays open.
        If Me.lstModules.SelectedItem Is Nothing Then
            ' Do nothing
        Else
            ' Because the list is bound to the array, SelectedItem is the module element itself.
            Me.SelectedModule = DirectCast(Me.lstModules.SelectedItem, IFSAModuleClass)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub pnlButtons_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlButtons.Paint

    End Sub

    Private Sub pnlMain_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlMain.Paint

    End Sub
End Class
