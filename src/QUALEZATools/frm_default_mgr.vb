' A wizard dialog loads a defaults file into a QUALEZASystem, or edits that system's properties
' and saves them to a defaults file. Each press of Next runs three steps in order: Get_values
' reads the choice on the current screen into next_view, Destroy_Controls disposes that screen's
' controls, and Create_Screen builds the screen named by next_view and records it as current_view.
' The controls of each screen live in extra_controls, and their index meaning differs per screen,
' so Get_values must run before Destroy_Controls. The property, save and load screens all work on
' the object given to Import, which Export hands back afterwards.
Imports System.IO

Public Class frm_default_mgr
    Inherits System.Windows.Forms.Form

    'Public members
    Public Enum screens
        ''' <summary>
        ''' Create_Screen and Get_values compare these values by name only, so the numbers
        ''' themselves are not used in this form.
        ''' </summary>
        Intro = 0
        SystemProp = 1
        Saving = 2
        Loading = 3
        Complete = 99
        Failed = 100
    End Enum

    'Private Members
    Private current_view As screens = screens.Intro
    ''' <summary>
    ''' Starts at Intro so that the Create_Screen call made on form load builds the intro screen
    ''' first.
    ''' </summary>
    Private next_view As screens = screens.Intro
    ''' <summary>
    ''' Holds only the controls of the screen on display. On Intro, indexes 0 to 4 are the five
    ''' option buttons; on Complete, index 0 is Yes and index 1 is No.
    ''' </summary>
    Private extra_controls() As Control
    Private current_system As QUALEZA.QUALEZASystem
    ''' <summary>
    ''' When True, the save and load screens also write the settings to
    ''' QUALEZA.QUALEZASystem.DefaultsFile.
    ''' </summary>
    Private ChangeIsGlobal As Boolean = False
    ''' <summary>
    ''' Set by the two create-and-apply options so that the Saving screen continues to Loading
    ''' instead of Complete.
    ''' </summary>
    Private SaveAndLoad As Boolean = False
    ''' <summary>
    ''' Set when Yes is chosen on the Complete screen, which keeps btn_Next_Click from closing the
    ''' dialog and lets the wizard start again at Intro.
    ''' </summary>
    Private Repeat As Boolean = False
    ''' <summary>
    ''' Holds the path last picked in a file dialog, which the load dialog offers again. Get_values
    ''' also stores an exception message here, and Make_ErrorScr shows it.
    ''' </summary>
    Private tmp_file As String = ""

    ''' <summary>
    ''' Since next_view starts as Intro, this builds the option screen.
    ''' </summary>
    Private Sub frm_default_mgr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Create_Screen()
    End Sub

    ''' <summary>
    ''' Sets the system that the property grid, save and load screens use, so it must be called
    ''' before the dialog is shown.
    ''' </summary>
    Public Function Import(ByRef source As QUALEZA.QUALEZASystem) As Boolean
        current_system = source
    End Function

    ''' <summary>
    ''' Returns the same system field that the wizard screens edited or loaded into.
    ''' </summary>
    Public Function Export() As QUALEZA.QUALEZASystem
        Return current_system
    End Function

    ''' <summary>
    ''' The order matters: values must be read before the controls that hold them are disposed, and
    ''' the close test below uses the screen that was just left.
    ''' </summary>
    Private Sub btn_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_next.Click
        Get_values()
        Destroy_Controls()

        ' The test uses current_view, not next_view. For example, on Complete with No, Get_values
        ' sets next_view to Failed and Repeat to False, so this branch closes with OK and the
        ' Failed screen is never built. With Yes, Repeat is True, so Create_Screen builds Intro
        ' again.
        If current_view = screens.Complete And Repeat <> True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        ElseIf current_view = screens.Failed Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Else
            Create_Screen()
        End If

    End Sub

    ''' <summary>
    ''' Disposes the screen controls before closing so that no dynamically added control stays
    ''' attached to the form.
    ''' </summary>
    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        Destroy_Controls()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps the current screen and its selection onto next_view and the mode flags. The casts
    ''' assume extra_controls still holds the radio buttons built for current_view.
    ''' </summary>
    Public Sub Get_values()
        Try
            ' The Intro indexes match the order of the buttons in Make_IntroScr: 0 and 1 load
            ' only, 2 and 3 edit, save and then load, and 4 edits and saves only.
            If current_view = screens.Intro Then
                If CType(extra_controls(0), RadioButton).Checked Then
                    ChangeIsGlobal = False
                    next_view = screens.Loading
                ElseIf CType(extra_controls(1), RadioButton).Checked Then
                    ChangeIsGlobal = True
                    next_view = screens.Loading
                ElseIf CType(extra_controls(2), RadioButton).Checked Then
                    ChangeIsGlobal = False
                    SaveAndLoad = True
                    next_view = screens.SystemProp
                ElseIf CType(extra_controls(3), RadioButton).Checked Then
                    ChangeIsGlobal = True
                    SaveAndLoad = True
                    next_view = screens.SystemProp
                ElseIf CType(extra_controls(4), RadioButton).Checked Then
                    ChangeIsGlobal = False
                    SaveAndLoad = False
                    next_view = screens.SystemProp
                Else
                    ' This branch runs only when no option is checked, and it sends the wizard to
                    ' the error screen.
                    ChangeIsGlobal = False
                    SaveAndLoad = False
                    next_view = screens.Failed
                End If
            ElseIf current_view = screens.SystemProp Then
                ' After the property grid, the wizard always goes to the save step.
                next_view = screens.Saving
            ElseIf current_view = screens.Saving Then
                ' Only the create-and-apply options load the saved file back, so "create only"
                ' ends after saving.
                If SaveAndLoad Then
                    next_view = screens.Loading
                Else
                    next_view = screens.Complete
                End If
            ElseIf current_view = screens.Loading Then
                next_view = screens.Complete
            ElseIf current_view = screens.Complete Then
                ' Index 0 is the Yes button built by Make_FinishScr.
                If CType(extra_controls(0), RadioButton).Checked Then
                    next_view = screens.Intro
                    Repeat = True
                Else
                    next_view = screens.Failed
                    Repeat = False
                End If
            End If
        Catch ex As Exception
            ' Any failure here goes to the error screen, with its text kept in tmp_file for
            ' Make_ErrorScr. One example is an invalid cast when extra_controls holds another
            ' screen's controls after Create_Screen fell back to an error screen.
            tmp_file = ex.Message
            next_view = screens.Failed
        End Try
    End Sub

    ''' <summary>
    ''' Layout is suspended while controls are added and resumed at the end. The save and load
    ''' builders resume and suspend it again around their file dialogs, so this bracket stays
    ''' balanced.
    ''' </summary>
    Public Sub Create_Screen()
        Me.SuspendLayout()
        Try
            If next_view = screens.Intro Then
                Make_IntroScr()
                ' current_view changes only after the builder returns without an exception.
                current_view = next_view
            ElseIf next_view = screens.SystemProp Then
                Make_SystemScr()
                current_view = next_view
            ElseIf next_view = screens.Saving Then
                Make_SavingScr()
                current_view = next_view
            ElseIf next_view = screens.Loading Then
                Make_LoadingScr()
                current_view = next_view
            ElseIf next_view = screens.Complete Then
                Make_FinishScr()
                current_view = next_view
            ElseIf next_view = screens.Failed Then
                Make_ErrorScr()
                current_view = next_view
            End If
        Catch ex As Exception
            ' On an exception, the error screen is built but current_view keeps its old value. The
            ' next press of Next then reads the wrong controls, Get_values catches the failure,
            ' and the wizard moves to Failed.
            Make_ErrorScr(ex.Message)
        End Try
        Me.Invalidate()
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' The five radio buttons share the form as parent, so checking one clears the others.
    ''' </summary>
    Public Sub Make_IntroScr()
        ' ReDim with an upper bound of 4 gives the five elements that are indexed 0 to 4.
        ReDim extra_controls(4)
        extra_controls(0) = New RadioButton
        extra_controls(1) = New RadioButton
        extra_controls(2) = New RadioButton
        extra_controls(3) = New RadioButton
        extra_controls(4) = New RadioButton

        extra_controls(0).Parent = Me
        extra_controls(1).Parent = Me
        extra_controls(2).Parent = Me
        extra_controls(3).Parent = Me
        extra_controls(4).Parent = Me

        extra_controls(0).Width = 200
        extra_controls(0).Height = 50
        extra_controls(1).Width = 200
        extra_controls(1).Height = 50
        extra_controls(2).Width = 200
        extra_controls(2).Height = 50
        extra_controls(3).Width = 200
        extra_controls(3).Height = 50
        extra_controls(4).Width = 200
        extra_controls(4).Height = 50

        extra_controls(0).Top = 125
        extra_controls(0).Left = 150
        extra_controls(1).Top = 175
        extra_controls(1).Left = 150
        extra_controls(2).Top = 225
        extra_controls(2).Left = 150
        extra_controls(3).Top = 275
        extra_controls(3).Left = 150
        extra_controls(4).Top = 325
        extra_controls(4).Left = 150

        lbl_Title.Text = "What would you like to do?"

        extra_controls(0).Text = "Load Defaults file and use to this system only"
        extra_controls(1).Text = "Load Defaults file and use for all systems, including this one"
        extra_controls(2).Text = "Create Defaults File and Apply To This Sytem"
        extra_controls(3).Text = "Create Defaults and Apply to All Systems, including this one"
        extra_controls(4).Text = "Create Defaults File only"

        ' Preselects "load for this system only", so Get_values always finds a checked option
        ' unless the user changes the controls in some other way.
        CType(extra_controls(0), RadioButton).Checked = True

        extra_controls(0).Enabled = True
        extra_controls(0).Visible = True
        extra_controls(1).Enabled = True
        extra_controls(1).Visible = True
        extra_controls(2).Enabled = True
        extra_controls(2).Visible = True
        extra_controls(3).Enabled = True
        extra_controls(3).Visible = True
        extra_controls(4).Enabled = True
        extra_controls(4).Visible = True

        extra_controls(0).BackColor = System.Drawing.Color.Transparent
        extra_controls(1).BackColor = System.Drawing.Color.Transparent
        extra_controls(2).BackColor = System.Drawing.Color.Transparent
        extra_controls(3).BackColor = System.Drawing.Color.Transparent
        extra_controls(4).BackColor = System.Drawing.Color.Transparent
    End Sub

    ''' <summary>
    ''' Builds a bordered panel between the title and bottom panels, holding a property grid that
    ''' edits current_system.
    ''' </summary>
    Public Sub Make_SystemScr()
        ReDim extra_controls(1)
        extra_controls(0) = New Panel
        extra_controls(1) = New PropertyGrid

        extra_controls(0).Parent = Me
        extra_controls(1).Parent = extra_controls(0)

        extra_controls(0).Width = Me.Width - 24
        ' This leaves a 5-pixel gap above and below the panel. For example, with pnl_title at Top
        ' 0 and Height 60 and pnl_bottom at Top 400, the height is 400 - 0 - 60 - 10 = 330 and Top
        ' is 65, so the panel ends at 395.
        extra_controls(0).Height = pnl_bottom.Top - pnl_title.Top - pnl_title.Height - 10
        extra_controls(0).Top = pnl_title.Top + pnl_title.Height + 5
        extra_controls(0).Left = 12

        extra_controls(1).Width = extra_controls(0).Width - 10
        extra_controls(1).Height = extra_controls(0).Height - 10

        lbl_Title.Text = "Manage Properties"

        extra_controls(0).Text = "Options"
        extra_controls(1).Text = "Properties"

        extra_controls(1).Top = 5
        extra_controls(1).Left = 5

        CType(extra_controls(0), Panel).BorderStyle = BorderStyle.Fixed3D

        ' Dock Fill sizes the grid to the panel's client area.
        CType(extra_controls(1), PropertyGrid).Dock = DockStyle.Fill
        ' Grid edits apply to the object it is given, which is the system that is saved on the
        ' next screen.
        CType(extra_controls(1), PropertyGrid).SelectedObject = current_system

        extra_controls(0).Enabled = True
        extra_controls(0).Visible = True
        extra_controls(1).Enabled = True
        extra_controls(1).Visible = True

        CType(extra_controls(1), PropertyGrid).Update()
    End Sub

    ''' <summary>
    ''' Shows the save dialog modally while the screen is being built, so the file is written before
    ''' Create_Screen returns.
    ''' </summary>
    Public Sub Make_SavingScr()
        Dim sfd As New SaveFileDialog

        ReDim extra_controls(0)
        extra_controls(0) = New Label

        extra_controls(0).Parent = Me

        extra_controls(0).Width = Me.Width - 100
        extra_controls(0).Height = pnl_bottom.Top - pnl_title.Top - pnl_title.Height
        extra_controls(0).Top = pnl_title.Top + pnl_title.Height
        extra_controls(0).Left = 50

        CType(extra_controls(0), Label).TextAlign = ContentAlignment.MiddleCenter
        CType(extra_controls(0), Label).Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 12, FontStyle.Regular, GraphicsUnit.Point)

        ' Both buttons stay disabled while the dialog and the save run, and the Finally block
        ' enables them again.
        btn_next.Enabled = False
        btn_cancel.Enabled = False
        extra_controls(0).BackColor = System.Drawing.Color.Transparent
        extra_controls(0).Enabled = True
        extra_controls(0).Visible = True

        lbl_Title.Text = "Save Defaults"
        extra_controls(0).Text = "Select File To Save..."

        ' Resumes layout and repaints so the status label appears before the modal dialog opens,
        ' because Create_Screen suspended layout before calling this.
        Me.ResumeLayout()
        Me.Update()

        Try
            With sfd
                .AddExtension = True
                .CheckPathExists = True

                .Filter = "FSA Defaults File (*.fsd)|*.FSD;*.fsd"
                .InitialDirectory = Application.StartupPath
                .FileName = "defaults.fsd"

                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    extra_controls(0).Text = "Saving File..."

                    tmp_file = .FileName
                    If File.Exists(tmp_file) Then
                        ' Any existing file is first copied into the startup folder under a name
                        ' that ends in the current tick count, so repeated saves keep separate
                        ' backups.
                        Dim copyname As String = Application.StartupPath & "\DFLT_Backup" & System.DateTime.Now.Ticks & ".fsd"
                        File.Copy(tmp_file, copyname, True)
                    End If
                    current_system.SaveDefaults(tmp_file)
                    ' A global change also writes the same settings to the shared defaults file.
                    If ChangeIsGlobal Then current_system.SaveDefaults(QUALEZA.QUALEZASystem.DefaultsFile)

                Else
                    ' Canceling is raised as an exception so it uses the same message path as a
                    ' failed save. The screen still counts as Saving, so the next press of Next
                    ' continues to Loading or Complete.
                    Throw New Exception("User Canceled The Save Process")
                End If
            End With
        Catch ex As Exception
            extra_controls(0).Text = "Error Saving File: " & ex.Message
            Me.Update()
        Finally
            btn_next.Enabled = True
            btn_cancel.Enabled = True
            If Not sfd Is Nothing Then
                sfd.Dispose()
                sfd = Nothing
            End If
        End Try

        ' Suspends layout again so that the ResumeLayout call in Create_Screen stays paired.
        Me.SuspendLayout()
    End Sub
    ''' <summary>
    ''' Mirrors the save step, but it loads the picked file into current_system and leaves errors
    ''' and cancellation shown on the label.
    ''' </summary>
    Public Sub Make_LoadingScr()
        Dim ofd As New OpenFileDialog

        ReDim extra_controls(0)
        extra_controls(0) = New Label

        extra_controls(0).Parent = Me

        extra_controls(0).Width = Me.Width - 100
        extra_controls(0).Height = pnl_bottom.Top - pnl_title.Top - pnl_title.Height
        extra_controls(0).Top = pnl_title.Top + pnl_title.Height
        extra_controls(0).Left = 50

        CType(extra_controls(0), Label).TextAlign = ContentAlignment.MiddleCenter
        CType(extra_controls(0), Label).Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 12, FontStyle.Regular, GraphicsUnit.Point)
        btn_next.Enabled = False
        btn_cancel.Enabled = False
        extra_controls(0).BackColor = System.Drawing.Color.Transparent
        extra_controls(0).Enabled = True
        extra_controls(0).Visible = True

        lbl_Title.Text = "Load Defaults"
        extra_controls(0).Text = "Select File to Load..."

        Me.ResumeLayout()
        Me.Update()

        Try
            With ofd
                .AddExtension = True
                .CheckPathExists = True
                .Filter = "FSA Defaults File (*.fsd)|*.FSD;*.fsd"
                .InitialDirectory = Application.StartupPath
                ' In the create-and-apply flow, this preselects the file that was just saved.
                If tmp_file <> "" Then
                    .FileName = tmp_file
                Else
                    .FileName = ""
                End If

                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    extra_controls(0).Text = "Loading file..."

                    tmp_file = .FileName
                    ' The existence check gives a clear message before LoadDefaults is called on a
                    ' missing path.
                    If Not File.Exists(tmp_file) Then Throw New Exception("The Defaults File Could not be found!")
                    current_system.LoadDefaults(tmp_file)
                    ' For a global change, the loaded settings are written on to the shared
                    ' defaults file.
                    If ChangeIsGlobal Then current_system.SaveDefaults(QUALEZA.QUALEZASystem.DefaultsFile)

                Else
                    Throw New Exception("User Canceled The Load Process")
                End If
            End With
        Catch ex As Exception
            extra_controls(0).Text = "Error Loading File: " & ex.Message
            Me.Update()
        Finally
            btn_next.Enabled = True
            btn_cancel.Enabled = True
            If Not ofd Is Nothing Then
                ofd.Dispose()
                ofd = Nothing
            End If
        End Try

        Me.SuspendLayout()
    End Sub

    ''' <summary>
    ''' Asks whether to run another task. Get_values reads index 0 (Yes) to loop back to Intro.
    ''' </summary>
    Public Sub Make_FinishScr()
        ReDim extra_controls(1)
        extra_controls(0) = New RadioButton
        extra_controls(1) = New RadioButton

        extra_controls(0).Parent = Me
        extra_controls(1).Parent = Me

        extra_controls(0).Width = 200
        extra_controls(0).Height = 50
        extra_controls(1).Width = 200
        extra_controls(1).Height = 50

        extra_controls(0).Top = 175
        extra_controls(0).Left = 250
        extra_controls(1).Top = 225
        extra_controls(1).Left = 250

        lbl_Title.Text = "Defaults management tasks complete. Would you like to perform additional actions?"

        extra_controls(0).Text = "Yes"
        extra_controls(1).Text = "No"

        CType(extra_controls(0), RadioButton).Checked = True

        extra_controls(0).Enabled = True
        extra_controls(0).Visible = True
        extra_controls(1).Enabled = True
        extra_controls(1).Visible = True

        extra_controls(0).BackColor = System.Drawing.Color.Transparent
        extra_controls(1).BackColor = System.Drawing.Color.Transparent
    End Sub

    ''' <summary>
    ''' Chooses the message in order of precedence: the passed text, then tmp_file, then a generic
    ''' sentence.
    ''' </summary>
    Public Sub Make_ErrorScr(Optional ByVal Error_Msg As String = "")
        ReDim extra_controls(0)
        extra_controls(0) = New Label

        btn_next.Enabled = True
        ' Next is relabeled Close, and btn_Next_Click closes the dialog with Cancel when it is
        ' pressed on this screen.
        btn_next.Text = "Close"

        extra_controls(0).Parent = Me

        extra_controls(0).Width = Me.Width - 100
        extra_controls(0).Height = pnl_bottom.Top - pnl_title.Top - pnl_title.Height
        extra_controls(0).Top = pnl_title.Top + pnl_title.Height
        extra_controls(0).Left = 50

        CType(extra_controls(0), Label).TextAlign = ContentAlignment.MiddleCenter
        CType(extra_controls(0), Label).Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 12, FontStyle.Regular, GraphicsUnit.Point)

        If Error_Msg <> "" Then
            Error_Msg = "The Defaults manager has encountered an unexpected error, " & Error_Msg & ". If this problem persists, please contact technical support."
        ElseIf tmp_file <> "" Then
            Error_Msg = "The Defaults manager has encountered an unexpected error, " & tmp_file & ". If this problem persists, please contact technical support."
        Else
            Error_Msg = "There has been an unexpected error in the Defaults Manager. If this problem persists, please contact technical support."
        End If

        extra_controls(0).Text = Error_Msg
        extra_controls(0).BackColor = System.Drawing.Color.Transparent

        lbl_Title.Text = "Error Running Defaults Manager!"
    End Sub

    ''' <summary>
    ''' Tolerates a missing array and empty slots, so it can run after a screen failed partway
    ''' through being built or after an earlier call.
    ''' </summary>
    Public Sub Destroy_Controls()
        If extra_controls Is Nothing Then Exit Sub
        For Each ctrl As Control In extra_controls
            If ctrl Is Nothing Then Continue For
            ctrl.Visible = False
            ctrl.Enabled = False
            ctrl.Dispose()
            ctrl = Nothing
        Next
        ' Clearing the array makes a second call return at once, for example when Cancel follows
        ' Next.
        extra_controls = Nothing
    End Sub

End Class
