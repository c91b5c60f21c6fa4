' Starts the program: it picks a monitor from the saved window position, shows a splash on its own
' thread, and builds and sizes the main form from the registry. It then handles command-line
' options, offers to restore an interrupted session, and runs the main form with an autosave
' watchdog attached. Main and the splash thread share the module-level flags: Main waits for
' SplashShown before creating the form, and the splash stays up until Main sets DoneLoading and a
' 4-second timer sets DoneWaiting. Any exception that escapes startup or the message loop goes to
' HandleError, which writes a log and ends the process.
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports TELRORIA.IO.ModelIO
Imports System.IO

Module Startup
    Private TargetScreen As Screen
    ''' <summary>
    ''' Set by ASyncTimerTick when the splash's 4000 ms timer fires. Together with DoneLoading it
    ''' ends the splash loop, so the splash stays up at least that long.
    ''' </summary>
    Private DoneWaiting As Boolean = False
    ''' <summary>
    ''' Set by Main once the form is ready or just before the autosave prompt. The splash loop needs
    ''' both this and DoneWaiting.
    ''' </summary>
    Private DoneLoading As Boolean = False
    ''' <summary>
    ''' Set once the splash has been drawn. Mono's drawing library is not thread-safe, so the main
    ''' form is built only after this.
    ''' </summary>
    Private SplashShown As Boolean = False
    Private MyVis As frmVIS
    Private MyAutosaveWatchdog As AutosaveWatchdog

    Public Sub Main()
        Dim AutoSaveFilePath As String = ""
        Dim IgnoreCurrentAutosave As Boolean = False
        Dim InterruptedBehavior As MsgBoxResult
        Try
            Console.WriteLine("Starting Main thread")
            With Thread.CurrentThread
                .Name = "QUALEZA 2009 Main Thread"
            End With
            'Figure out what screen to start on
            Console.WriteLine("Opening Registry Size Key")
            Dim SizeKey As RegistryKey = Registry.CurrentUser.OpenSubKey(SettingsSubkeyName & "MainForm")
            If Not (SizeKey Is Nothing) Then
                ' Integer.MinValue marks a missing Left or Top value. The monitor holding that
                ' corner is chosen only when both are present; otherwise the primary screen is
                ' used.
                Dim TopLeft As New Point(CInt(SizeKey.GetValue("Left", Integer.MinValue)), CInt(SizeKey.GetValue("Top", Integer.MinValue)))
                If Not (TopLeft.X = Integer.MinValue Or TopLeft.Y = Integer.MinValue) Then
                    TargetScreen = Screen.FromPoint(TopLeft)
                Else
                    TargetScreen = Screen.PrimaryScreen
                End If
            Else
                TargetScreen = Screen.PrimaryScreen
            End If

            Console.WriteLine("Starting Splash Screen")
            ' Running the splash on a background thread means it cannot keep the process alive if
            ' Main returns early, for example after --help.
            Dim SplashTh As New Thread(AddressOf ShowSplashForm)
            With SplashTh
                .IsBackground = True
                .Name = "Splash Form Thread"
                .Priority = ThreadPriority.AboveNormal
                .Start()
            End With
            ' Polls until the splash has drawn or its thread has died, so the main form is never
            ' constructed while the splash is still being painted.
            While SplashTh.IsAlive And Not SplashShown
                Thread.Sleep(10)
            End While

            Console.WriteLine("Creating Main Form")
            MyVis = New frmVIS
            'Size up the Main form
            If Not (SizeKey Is Nothing) Then
                ' Each saved value falls back to the form's current location or size when it is
                ' missing from the key.
                Dim MainSize As New Rectangle(CInt(SizeKey.GetValue("Left", MyVis.Location.X)), CInt(SizeKey.GetValue("Top", MyVis.Location.Y)), CInt(SizeKey.GetValue("Width", MyVis.Size.Width)), CInt(SizeKey.GetValue("Height", MyVis.Size.Height)))
                'Size up inside working area
                MainSize.Intersect(TargetScreen.WorkingArea)
                ' Clipping to the working area can leave a sliver or an empty rectangle when the
                ' saved window was mostly off-screen. In that case the whole working area is used
                ' instead.
                If MainSize.Width < SystemInformation.MinimumWindowSize.Width Or MainSize.Height < SystemInformation.MinimumWindowSize.Height Then MainSize = TargetScreen.WorkingArea
                'offset the bottom so the full height is shown.
                MainSize.Height -= SystemInformation.CaptionHeight
                ' Example: a height of 1040 with a 23-pixel caption and 1-pixel borders becomes
                ' 1040 - 23 + 2 = 1019.
                MainSize.Height += SystemInformation.BorderSize.Height * 2

                MyVis.DesktopBounds = MainSize
                ' The key stays open until here because both the screen choice and the bounds are
                ' read from it.
                SizeKey.Close()
            Else
                MyVis.Location = TargetScreen.WorkingArea.Location
                MyVis.Size = TargetScreen.WorkingArea.Size
            End If

            Console.WriteLine("Parsing Command Arguements")
            ' GetCommandLineArgs raises NotSupportedException on platforms without command-line
            ' arguments. The empty Catch below then skips option handling and startup carries on.
            Try
                Dim CommandArgs() As String = Environment.GetCommandLineArgs
                ' Index 0 holds the executable path, so parsing starts at 1. Arguments with no
                ' leading - or / are ignored.
                For I As Integer = 1 To CommandArgs.Length - 1
                    If CommandArgs(I).StartsWith("--") Then
                        ' Options are case-insensitive, so --Version becomes version. Every
                        ' option, recognised or not, returns from Main before the form is shown.
                        Dim CommandPrase As String = CommandArgs(I).Substring(2).ToLower
                        If CommandPrase = "help" Then
                            ShowHelp()
                            Exit Sub
                        ElseIf CommandPrase = "version" Then
                            MsgBox(Application.ProductName & " Version " & Application.ProductVersion, MsgBoxStyle.Information, IDEConstants.PROGRAM_NAME)
                            Exit Sub
                        Else
                            MsgBox("Unrecognized Parameter: " & CommandArgs(I).Substring(1).ToLower, MsgBoxStyle.Exclamation, IDEConstants.PROGRAM_NAME)
                            Exit Sub
                        End If
                    ElseIf CommandArgs(I).StartsWith("/") Or CommandArgs(I).StartsWith("-") Then
                        ' A single dash and a slash share the same short names, so /?, -h, -help
                        ' and -v all work.
                        Dim CommandPrase As String = CommandArgs(I).Substring(1).ToLower
                        If CommandPrase = "v" Then
                            MsgBox(Application.ProductName & " Version " & Application.ProductVersion, MsgBoxStyle.Information, IDEConstants.PROGRAM_NAME)
                            Exit Sub
                        ElseIf CommandPrase = "?" Then
                            ShowHelp()
                            Exit Sub
                        ElseIf CommandPrase = "help" Then
                            ShowHelp()
                            Exit Sub
                        ElseIf CommandPrase = "h" Then
                            ShowHelp()
                            Exit Sub
                        Else
                            MsgBox("Unrecognized Parameter: " & CommandArgs(I).Substring(1).ToLower, MsgBoxStyle.Exclamation, IDEConstants.PROGRAM_NAME)
                            Exit Sub
                        End If
                    End If
                Next
            Catch ex As NotSupportedException
            End Try

            If Not IgnoreCurrentAutosave Then
                Console.WriteLine("Checking for interrupted session")
                ' The result is compared against two markers. NONE means there is nothing to
                ' restore, NEW means an unnamed session, and any other value is the path of the
                ' file that was being edited.
                AutoSaveFilePath = Autosave.CheckForValidAutoSaveFile()

                If AutoSaveFilePath <> "NONE" Then
                    Application.DoEvents()
                    Console.WriteLine("Closing Splash Screen")
                    ' The splash is ended before the restore prompt appears. Setting DoneLoading
                    ' releases its loop, and if the thread has not finished within 5 seconds it is
                    ' aborted.
                    If SplashTh.IsAlive Then
                        'Done waiting! Load up the GUI!!!
                        DoneLoading = True
                        SplashTh.Join(5000)
                        If SplashTh.IsAlive Then
                            SplashTh.Abort()
                        End If
                    End If

                    If AutoSaveFilePath <> "NEW" Then
                        InterruptedBehavior = MsgBox("Editing of the file " & AutoSaveFilePath & " was appearently interrupted. Do you wish to restore from the temporary backup?", MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, "QUALEZA 2009 Autosave")
                    Else
                        InterruptedBehavior = MsgBox("Editing of a new file was appearently interrupted. Do you wish to restore from the temporary backup?", MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, "QUALEZA 2009 Autosave")
                    End If
                    If InterruptedBehavior = MsgBoxResult.Yes Then
                        Dim InitalSys As FSASystem = Autosave.LoadAutoSave()
                        Dim TargetFileName As String
                        ' A NEW session is handed to the form with an empty file name instead of a
                        ' path.
                        If AutoSaveFilePath = "NEW" Then
                            TargetFileName = ""
                        Else
                            TargetFileName = AutoSaveFilePath
                        End If
                        MyVis.SetInitalSystem(InitalSys, TargetFileName)
                    End If
                End If
            End If

            'remove stray autosave file
            Autosave.RemoveAutoSaveFile()
            ' By this point the autosave file has been removed whether or not the user restored
            ' from it, so the prompt is not repeated on the next start.
            Console.WriteLine("Showing Main Form")
            MyVis.Show()
            Application.DoEvents()
            DoneLoading = True
            Console.WriteLine("Closing Splash Screen")
            ' Joins and aborts in the same way as before the autosave prompt. If that already
            ' happened, IsAlive is false and this block is skipped.
            If SplashTh.IsAlive Then
                'Done waiting! Load up the GUI!!!
                SplashTh.Join(5000)
                If SplashTh.IsAlive Then
                    SplashTh.Abort()
                End If
            End If
            MyVis.Show()
            MyVis.Activate()
            Console.WriteLine("Starting Error Handling System")
            ' Registered only now, so exceptions raised during startup reach the outer Catch
            ' instead of this handler.
            AddHandler Application.ThreadException, AddressOf HandleError

            'no error handling below this line
            Console.WriteLine("Starting autosave system")
            ' The watchdog gets a one-minute Interval, AutoSaveFrequency intervals per save, and
            ' the form to save from.
            MyAutosaveWatchdog = New AutosaveWatchdog
            MyAutosaveWatchdog.Interval = IDEConstants.MilisecondsPerMinute
            MyAutosaveWatchdog.InvervalsPerSave = IDEConstants.AutoSaveFrequency
            MyAutosaveWatchdog.AtatchedGUI = MyVis

            MyAutosaveWatchdog.Start()
            Console.WriteLine("Running the Program")
            ' Blocks until the main form closes. The cleanup below runs only on a normal close,
            ' because HandleError ends the process with End.
            Application.Run(MyVis)
            MyVis = Nothing
            Console.WriteLine("Stopping the autosave system")
            MyAutosaveWatchdog.Stop()
            MyAutosaveWatchdog = Nothing
            ' A clean exit removes the autosave file, so one is left behind only when this point
            ' is not reached.
            Autosave.RemoveAutoSaveFile()

            Console.WriteLine("Stopping the Error handling system")
            RemoveHandler Application.ThreadException, AddressOf HandleError
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            ' Startup failures get the same log-and-exit treatment as UI-thread exceptions. There
            ' is no sender to pass.
            HandleError(Nothing, New ThreadExceptionEventArgs(ex))
        End Try

        Console.WriteLine("Exiting QualeZa 2009")
    End Sub

    Private Sub ShowHelp()
        ' Builds the usage text from the executable's own file name, so the first line matches
        ' whatever the program file is called.
        MsgBox(Path.GetFileNameWithoutExtension(Application.ExecutablePath) & " -v?h" & Environment.NewLine & _
        "-h,-?,--help     Displays this dialog" & Environment.NewLine & _
        "-v,--version     Displays the Version of " & Application.ProductName & Environment.NewLine, MsgBoxStyle.Information, "QUALEZA 2009")
    End Sub

    ''' <summary>
    ''' Runs on the splash thread. It shows the splash centred on TargetScreen, reports SplashShown
    ''' to Main, lowers its own priority, then idles until both DoneWaiting and DoneLoading are set.
    ''' </summary>
    Public Sub ShowSplashForm()
        Dim SplashThread As Thread = Thread.CurrentThread

        Dim MySplash As New frmSplash
        Dim ASyncTimer As New System.Timers.Timer(4000)
        AddHandler ASyncTimer.Elapsed, AddressOf ASyncTimerTick
        Try

            ASyncTimer.Start()
            ' Centres the splash in the working area. With Left 0, Width 1920 and a 400-pixel
            ' splash, X = 960 - 200 + 0 = 760; the same is done vertically with Top and Height.
            MySplash.Location = New Point(TargetScreen.WorkingArea.Width \ 2 - MySplash.Width \ 2 + TargetScreen.WorkingArea.Left, TargetScreen.WorkingArea.Height \ 2 - MySplash.Height \ 2 + TargetScreen.WorkingArea.Top)
            MySplash.Show()
            Application.DoEvents()
            SplashShown = True
            ' Once the splash is drawn, priority drops so the idle loop does not compete with Main
            ' while it builds the form.
            SplashThread.Priority = ThreadPriority.BelowNormal
            While Not (DoneWaiting And DoneLoading)
                System.Threading.Thread.Sleep(100)
            End While
        Catch ex As ThreadAbortException
        Finally
            ' Runs both when the loop ends and when Main aborts the thread, so the splash form is
            ' hidden and disposed on the thread that created it.
            SplashThread.Priority = ThreadPriority.Normal
            MySplash.Hide()
            MySplash.Dispose()
            MySplash = Nothing
            ASyncTimer.Stop()
            RemoveHandler ASyncTimer.Elapsed, AddressOf ASyncTimerTick
            ASyncTimer = Nothing
            SplashThread = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Raised on a thread-pool thread by System.Timers.Timer. Stopping the timer makes the 4-second
    ''' wait fire only once.
    ''' </summary>
    Public Sub ASyncTimerTick(ByVal s As Object, ByVal e As System.Timers.ElapsedEventArgs)
        DoneWaiting = True
        CType(s, System.Timers.Timer).Stop()
    End Sub

    ''' <summary>
    ''' Shows a notice, writes errorlog.txt next to the executable, then ends the process. Each
    ''' stage has its own Try, so a failure in one still lets the next run.
    ''' </summary>
    Public Sub HandleError(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        Try
            MessageBox.Show("An unhandled exception occured. This is usually a bug in the program. To get support for this, please send a detailed description of what you were doing, as well as the file errorlog.txt in the application directory (typically Program Files\ZENDELIX\QualeZa) to support@drainage-support.example.", "QUALEZA 2009 Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex2 As Exception
        End Try

        Try
            Dim RecoveredExceptionFilePath As String = System.IO.Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "errorlog.txt")
            ' A read-only log file is reported and left untouched. Otherwise FileMode.Create
            ' overwrites the previous log, so only the latest error is kept.
            If File.Exists(RecoveredExceptionFilePath) Then
                If CBool(File.GetAttributes(RecoveredExceptionFilePath) And FileAttributes.ReadOnly) Then
                    MessageBox.Show("Cannot write error stack file: errorlog.txt is a readonly file.")
                    Exit Try
                End If
            End If
            Dim RecoveredExceptionFile As New FileStream(RecoveredExceptionFilePath, FileMode.Create)
            ' Written as ASCII, so any character outside that range in a message or path becomes a
            ' question mark.
            Dim WriteLog As New StreamWriter(RecoveredExceptionFile, System.Text.Encoding.ASCII)
            WriteLog.WriteLine("Error Log for " & PROGRAM_NAME & " " & "Version " & Application.ProductVersion)
            WriteLog.WriteLine()
            WriteLog.WriteLine("Time: " & Now.ToString)
            WriteLog.WriteLine()
            WriteLog.WriteLine("Error Message:")
            WriteLog.WriteLine(ex.Message)
            WriteLog.WriteLine()
            WriteLog.WriteLine("Error Type:")
            WriteLog.WriteLine(ex.GetType.FullName)
            WriteLog.WriteLine()
            WriteLog.WriteLine("System OS Info:")
            ' Only the three Windows platform IDs are named. Every other platform, Unix included,
            ' is logged as Unknown OS.
            Select Case Environment.OSVersion.Platform
                Case PlatformID.Win32S
                    WriteLog.WriteLine("Windows Win32s: " & Environment.OSVersion.Version.ToString)
                Case PlatformID.Win32Windows
                    WriteLog.WriteLine("Windows 95/98/Me: " & Environment.OSVersion.Version.ToString)
                Case PlatformID.Win32NT
                    WriteLog.WriteLine("Windows NT/2000/XP: " & Environment.OSVersion.Version.ToString)
                Case Else
                    WriteLog.WriteLine("Unknown OS")
            End Select

            WriteLog.WriteLine()
            WriteLog.WriteLine("Program Call Stack:")
            WriteLog.WriteLine(ex.StackTrace)
            WriteLog.WriteLine()

            'Flush this information incase something goes wrong while gathering the rest
            WriteLog.Flush()

            WriteLog.WriteLine("Loaded Assemblies:")
            For Each LoadedAssembly As System.Reflection.Assembly In System.AppDomain.CurrentDomain.GetAssemblies
                WriteLog.WriteLine(LoadedAssembly.FullName)
            Next
            WriteLog.Close()
            WriteLog = Nothing
            RecoveredExceptionFile = Nothing
        Catch ex2 As Exception
            Try
                MessageBox.Show("Unable to write error stack file.", "QUALEZA 2009 Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex3 As Exception
            End Try
        End Try

        ' Application.Exit asks the message loops to close. End follows regardless and terminates
        ' the process even if Exit failed.
        Try
            'attempt to throw down the whole app,w/o losing the form.
            Application.Exit()
        Catch ex2 As Exception
        End Try
        End
    End Sub

End Module
