' Runs a QUALEZASystem through an external native sewer-design engine and turns the results into a
' multi-section HTML report. RunModel asks for a tailwater value and initializes the engine. It
' then sends the global parameters and the manhole/sewer tree, starting at sewer ID 0, and runs
' the four solvers in a fixed order. After that it copies the parameters and every element back,
' then rehashes, reports and commits. ModelLite repeats the same engine sequence with a given
' depth and no dialog, report or commit, and returns a message instead of showing one. Each run
' that reaches uds_initialize ends with uds_finialize in its own Try block, whether the run
' succeeded or failed.
Imports System.IO
Imports System.Text

Namespace Model
''' <summary>
''' Model plug-in that copies a QUALEZASystem into the native engine, runs its solvers, copies the
''' results back and writes the HTML report.
''' </summary>
Public Class QUALEZA_model
    Inherits TELRORIA.Model
    ''' <summary>
    ''' When True, RunModel still writes the report files but does not open them. ModelLite never
    ''' writes a report, so this flag has no effect there.
    ''' </summary>
    Public suppress_output As Boolean = False

    'Imports the math functions from the Math dll
    Declare Function uds_initialize Lib "UDSMath211.dll" () As Integer
    ''' <summary>
    ''' The parameter structure is passed ByRef. The set call reads it into the engine, and the get
    ''' call fills the caller's structure in place; RunModel reuses the same SysPar variable for
    ''' both directions.
    ''' </summary>
    Declare Function uds_setSystemParam Lib "UDSMath211.dll" (ByRef newparam As UDSMathStructures.UDSGlobalParam) As Integer
    Declare Function uds_getSystemParam Lib "UDSMath211.dll" (ByRef outparam As UDSMathStructures.UDSGlobalParam) As Integer

    ''' <summary>
    ''' Adds one element under the element whose ID is parentId. The get call fills the structure
    ''' passed ByRef for the element with the given ID.
    ''' </summary>
    Declare Function uds_addManholeSewer Lib "UDSMath211.dll" (ByVal parentId As Integer, ByRef data As UDSMathStructures.UDSElement) As Integer
    Declare Function uds_getManholeSewer Lib "UDSMath211.dll" (ByVal ID As Integer, ByRef data As UDSMathStructures.UDSElement) As Integer

    ''' <summary>
    ''' The four solver steps. RunModel and ModelLite call them in this order: local contribution,
    ''' sizing, backwater, excavation. Each returns 0 on success and otherwise a code that
    ''' getErrorMessage turns into text.
    ''' </summary>
    Declare Function uds_calcLocalContrib Lib "UDSMath211.dll" () As Integer
    Declare Function uds_sizeSewers Lib "UDSMath211.dll" () As Integer
    Declare Function uds_calcBackwater Lib "UDSMath211.dll" () As Integer
    Declare Function uds_calcExcavaton Lib "UDSMath211.dll" () As Integer

    ''' <summary>
    ''' Closes the engine session opened by uds_initialize. Both run paths call it after their main
    ''' Try block, so it also runs after a solver failure.
    ''' </summary>
    Declare Function uds_finialize Lib "UDSMath211.dll" () As Integer


    Public Overrides ReadOnly Property About() As String
        Get
            Return "Interface for the new QualeZa 2009 Math engine based on the original QUALEZA program by Pat Rivers. Written by Sam Holt."
        End Get
    End Property

    ''' <summary>
    ''' Only process the Nud Target object
    ''' </summary>
    Public Overrides Function CanProcess(ByVal ObjectGraphType As System.Type) As Boolean
        ' True only when ObjectGraphType is QUALEZASystem or a type derived from it.
        If GetType(QUALEZASystem).IsAssignableFrom(ObjectGraphType) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' RunModel does change the target system: it overwrites HGL_o and calls commitModelResults.
    ''' This answer reports that.
    ''' </summary>
    Public Overrides Function CausesIntentionalSideEffects() As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property FriendlyName() As String
        Get
            Return "QUALEZA Math Model Interface"
        End Get
    End Property

    ''' <summary>
    ''' Builds a small text template that mixes markup with code blocks between "&lt;%" and "%&gt;".
    ''' The code part declares a class Output whose Go method writes OutputData, converted to a
    ''' string, inside a PRE element. TargetSystem and Results are not read here; the same template
    ''' is returned for every call.
    ''' </summary>
    Public Overrides Function GetResultProcessingReader(ByVal TargetSystem As TELRORIA.FSASystem, ByVal Results As Object) As System.IO.TextReader
        'Return the reader for the standard Nud Table Default Formatting
        Dim strBuilder As New System.Text.StringBuilder()
        ' The first code block opens the class and the Go method. The next "%>" switches back to
        ' literal markup, so the PRE line is output text inside Go.
        strBuilder.Append("<%" & System.Environment.NewLine)
        strBuilder.Append("Option Strict off" & System.Environment.NewLine)
        strBuilder.Append("Public Class Output" & System.Environment.NewLine)
        strBuilder.Append("Public Sub Go(Document as object, OutputData as object)" & System.Environment.NewLine)
        strBuilder.Append("%>" & System.Environment.NewLine)
        ' ctype(OutputData,string) fails at run time if the output object cannot be converted to a
        ' string. The page is then not produced.
        strBuilder.Append("<PRE><%=ctype(OutputData,string)%></PRE></body></html>" & System.Environment.NewLine)
        strBuilder.Append("<%" & System.Environment.NewLine) 'need an open to match the close in the pre.
        strBuilder.Append("end sub" & System.Environment.NewLine)
        strBuilder.Append("end class" & System.Environment.NewLine)
        strBuilder.Append("%>" & System.Environment.NewLine)
        Return New IO.StringReader(strBuilder.ToString)
    End Function

    ''' <summary>
    ''' Returns the same validator type for every object type. CanProcess is what limits this model
    ''' to QUALEZASystem graphs.
    ''' </summary>
    Public Overrides Function GetValidator(ByVal ObjectGraphType As System.Type) As System.Type
        Return GetType(QUALEZA.Validator.QUALEZAValidator)
    End Function

    Public Overrides ReadOnly Property RequiredModuleInterfaceVersion() As Integer
        Get
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' Interactive run. It asks for the tailwater depth and report file, loads the engine, solves,
    ''' and copies results back into TargetSystem. It then optionally writes and opens the HTML
    ''' report and commits flows and sizes as chosen in the dialog. Any failure after the dialog
    ''' ends in a message box, not an exception to the caller, and Output is left untouched.
    ''' </summary>
    Protected Overrides Sub RunModel(ByVal TargetSystem As TELRORIA.FSASystem, ByVal SourceFilename As String, ByRef Output As Object)
        Dim inputForm As New frmTargetBox()
        Try
            ' The progress percentages and LED states drive the host's status display. They do not
            ' affect the calculation.
            ChangeStateDialog(2, "Waiting for user input...", "Initialization")
            ChangeLedColor(TELRORIA.LightStates.MultiOff)
            ' Pre-fills the dialog with the tailwater value stored on the system, but only when
            ' one exists. A stored text that CDec cannot parse throws, and the Catch below turns
            ' it into a failed-run message.
            If CType(TargetSystem, QUALEZASystem).HGL_o <> "" Then
                inputForm.Num_depth.Value = CDec(CType(TargetSystem, QUALEZASystem).HGL_o)
            End If

            ' ShowDialog returns a DialogResult; OK has the same value (1) as MsgBoxResult.Ok, so
            ' the comparison works through an implicit conversion.
            Dim Result As MsgBoxResult = inputForm.ShowDialog()
            ' Cancel returns before uds_initialize is called. Exit Sub also skips the finalize
            ' block after the Try, so no engine session is opened or closed.
            If Result <> MsgBoxResult.Ok Then
                ChangeStateDialog(100, "Canceled...")
                ChangeLedColor(TELRORIA.LightStates.Red)
                Exit Sub
            End If
            ' All dialog values are read before Dispose, because the controls cannot be used
            ' afterwards.
            Dim fname As String = inputForm.txt_fname.Text
            ' The depth is stored back on the system as text. For example, a value of 5280.5
            ' becomes "5280.5" under the current culture. The report later prints this same string
            ' as the tailwater elevation.
            CType(TargetSystem, QUALEZASystem).HGL_o = CStr(inputForm.Num_depth.Value)
            Dim commitFlows As Boolean = inputForm.chkCommitFlows.Checked()
            Dim commitSizes As Boolean = inputForm.chkCommitSize.Checked()
            inputForm.Dispose()
            ChangeStateDialog(5, "Initializing Math Engine...")
            ChangeLedColor(TELRORIA.LightStates.Green)
            ' The engine must be initialized before any parameter or element is sent. A nonzero
            ' code is decoded by getErrorMessage and thrown to the Catch below.
            Dim ResultCode As Integer = uds_initialize()
            If ResultCode <> 0 Then
                Throw New Exception(getErrorMessage(ResultCode))
            End If

            ChangeStateDialog(6, "Populating Math Engine...")
            ChangeLedColor(TELRORIA.LightStates.Green)
            'Store all the data from the Sewer object into the math engine
            Dim SysPar As UDSMathStructures.UDSGlobalParam = CType(TargetSystem, QUALEZASystem).getMathObj
            ResultCode = uds_setSystemParam(SysPar)
            If ResultCode <> 0 Then Throw New Exception(getErrorMessage(ResultCode))

            'Recurse over the element graph...
            Dim RootElement As QUALEZASystem.ManholeSewer = CType(TargetSystem, QUALEZASystem).find_element(QUALEZASystem.ElementTypes.Sewer, 0)
            If RootElement Is Nothing Then Throw New Exception("Could not find root element (Sewer ID 0).")
            ' Adds the whole tree and then reads it straight back, so each element object holds
            ' the engine's copy of its data before any solver runs.
            addElementTree(RootElement)
            retrieveElementTree(RootElement)


            ChangeStateDialog(10, "Running Rational Method Solver...", "Running")
            ChangeLedColor(TELRORIA.LightStates.Green)

            ' Rational method step: local flow contribution for each element.
            ResultCode = uds_calcLocalContrib()
            If ResultCode <> 0 Then
                Throw New Exception(getErrorMessage(ResultCode))
            End If
            ' Reads results after the first solver. If a later solver throws, the elements keep
            ' these local-contribution values rather than only their inputs.
            retrieveElementTree(RootElement)
            ChangeStateDialog(25, "Running Sewer Sizer...")
            ChangeLedColor(TELRORIA.LightStates.Green)

            ' Sizing step. Its results are not read back until all solvers finish.
            ResultCode = uds_sizeSewers()
            If ResultCode <> 0 Then Throw New Exception(getErrorMessage(ResultCode))
            ChangeStateDialog(40, "Running Backwater Calculations...")
            ChangeLedColor(TELRORIA.LightStates.Green)

            ' Backwater step, run after sizing.
            ResultCode = uds_calcBackwater()
            If ResultCode <> 0 Then
                Throw New Exception(getErrorMessage(ResultCode))
            End If

            ChangeStateDialog(55, "Running Excavation Estimate...")
            ChangeLedColor(TELRORIA.LightStates.Green)

            ' Excavation step, the last solver call.
            ResultCode = uds_calcExcavaton()
            If ResultCode <> 0 Then
                Throw New Exception(getErrorMessage(ResultCode))
            End If

            'Retrieve the results
            ChangeStateDialog(70, "Retrieving Results...")
            ChangeLedColor(TELRORIA.LightStates.Green)


            ' Fills SysPar with the solved system-wide values.
            ResultCode = uds_getSystemParam(SysPar)
            If ResultCode <> 0 Then Throw New Exception(getErrorMessage(ResultCode))

            ' System parameters are applied first, then every element is refreshed from the engine
            ' by ID.
            CType(TargetSystem, QUALEZASystem).fromMathObj(SysPar) 'Updates sys param.
            retrieveElementTree(RootElement) 'Updates everyhting else
            ' Recomputes the stored hash from the updated system, so the host sees the results as
            ' the current state.
            QUALEZA_Constants.ChangeHash(CType(TargetSystem, QUALEZASystem).computeHash())

            ChangeStateDialog(100, "Model Finished!", "Finished!")
            ChangeLedColor(TELRORIA.LightStates.Green)

            ' The report is skipped entirely when the NoReport option is set. In that case the
            ' file name from the dialog is not used.
            If Not QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.NoReport) Then
                ChangeStateDialog(80, "Generating Output Report...")
                ChangeLedColor(TELRORIA.LightStates.Green)
                ' make_HTML has no Catch of its own, so file or template errors propagate to the
                ' Catch below. Its Boolean result is not checked here.
                make_HTML(TargetSystem, fname)
                If Not (suppress_output) Then
                    ChangeStateDialog(90, "Launching Web Browser...")
                    ChangeLedColor(TELRORIA.LightStates.Green)
                    ' The existence check covers both a write that produced no file and an empty
                    ' name from the dialog. The empty name gets its own message.
                    If IO.File.Exists(fname) Then
                        ' The desktop's opener opens the report with the program associated with
                        ' its extension.
                        TELRORIA.OpenDocument(fname)
                    Else
                        If fname = "" Then
                            Throw New Exception("Error creating output file.")
                        Else
                            Throw New Exception(fname & " not found")
                        End If
                    End If
                End If
            End If

            ' Commits run after the report and regardless of report options. The two dialog check
            ' boxes decide whether flows and sizes are committed.
            ChangeStateDialog(99, "Committing Results!", "Finalizing")
            CType(TargetSystem, QUALEZASystem).commitModelResults(commitFlows, commitSizes)
            ' Hashes again because the commit may have changed the system after the first hash.
            QUALEZA_Constants.ChangeHash(CType(TargetSystem, QUALEZASystem).computeHash())
            ChangeStateDialog(100, "Model Finished!", "Finished!")
            ChangeLedColor(TELRORIA.LightStates.Green)


        Catch ex As Exception
            'Report the Failure
            ChangeLedColor(TELRORIA.LightStates.Red)
            ' The message shows the exception text. For engine failures this is the decoded string
            ' from getErrorMessage, and for element failures it includes the element ID and raw
            ' code.
            MsgBox("Model Run Failed: " & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Model Failed")
        End Try

        ' Runs after both success and failure of the block above, so a solver error does not leave
        ' the engine open.
        Try
            Dim msgCode As Integer = uds_finialize()
            If msgCode <> 0 Then
                ' Finalize codes are shown raw, not decoded.
                Throw New Exception(msgCode.ToString)
            End If
        Catch ex As Exception
            MsgBox("Could not finalize math engine: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends an element and then, recursively, each of its children. A parent is therefore always
    ''' added before its children, and each parentId passed refers to an element already in the
    ''' engine. Recursion depth equals the depth of the tree, and the first failing element stops
    ''' the whole add with its ID and code.
    ''' </summary>
    Public Sub addElementTree(ByRef element As QUALEZASystem.ManholeSewer)
        'export the data in Documnetation order
        Dim mathobj As UDSMathStructures.ElementConnection = element.getMathObj
        ' getMathObj supplies both the parent's ID and the element data. Only the element part
        ' goes to the engine as data.
        Dim errorCode As Integer = uds_addManholeSewer(mathobj.parentId, mathobj.element)
        If errorCode <> 0 Then
            Throw New Exception("Could not add element " & CStr(mathobj.element.ID) & ": Model returned " & errorCode.ToString)
        End If

        ' Children are visited in the order their dictionary enumerates them.
        For Each subsewer As QUALEZASystem.ManholeSewer In element.Children.Values
            addElementTree(subsewer)
        Next
    End Sub

    ''' <summary>
    ''' Samples the math engine for the element tree.
    ''' </summary>
    ''' <param name="Element">The element tree to update</param>
    Public Sub retrieveElementTree(ByRef element As QUALEZASystem.ManholeSewer)
        ' Reads each element back from the engine by its SewerNumber and applies it with
        ' fromMathObj, then repeats for each child. Elements added under other IDs cannot be found
        ' this way.
        Dim mathobj As UDSMathStructures.ElementConnection
        ' The engine fills mathobj.element in place. The connection's parent field is not set by
        ' this call.
        Dim errorCode As Integer = uds_getManholeSewer(element.SewerNumber, mathobj.element)
        If errorCode <> 0 Then
            Throw New Exception("Could not retrieve element " & CStr(mathobj.element.ID) & ": Model returned " & errorCode.ToString)
        End If
        ' The element's values are overwritten with what the engine holds for this ID.
        element.fromMathObj(mathobj)
        For Each subsewer As QUALEZASystem.ManholeSewer In element.Children.Values
            retrieveElementTree(subsewer)
        Next
    End Sub

    'Peforms the Model run without creating dialogs or requesting user input
    Public Function ModelLite(ByRef targetSystem As TELRORIA.FSASystem, ByRef depth As Double) As String
        ' Non-interactive run with a given tailwater depth. It follows the same engine sequence as
        ' RunModel but shows no dialog and writes no report. It does not commit and does not read
        ' results between solvers. The returned text is "Model ran Sucessfully", the failure
        ' message, or the finalize failure message.
        Dim resultMessage As String
        Try
            ' The depth is stored as text on the system before getMathObj, so the engine receives
            ' it with the other system parameters. The ByRef depth itself is not changed.
            CType(targetSystem, QUALEZASystem).HGL_o = CStr(depth)

            Dim resultCode As Integer = uds_initialize()
            ' Initialize and parameter failures report the raw code, while solver failures below
            ' use getErrorMessage.
            If resultCode <> 0 Then Throw New Exception("Could not initialize model: " & resultCode.ToString)

            'Store all the data from the Sewer object into the math engine
            Dim sysParam As UDSMathStructures.UDSGlobalParam = CType(targetSystem, QUALEZASystem).getMathObj
            resultCode = uds_setSystemParam(sysParam)
            If resultCode <> 0 Then Throw New Exception("Could not set system parameters: " & resultCode.ToString)

            'Recurse over the element graph...
            Dim RootElement As QUALEZASystem.ManholeSewer = CType(targetSystem, QUALEZASystem).find_element(QUALEZASystem.ElementTypes.Sewer, 0)
            If RootElement Is Nothing Then Throw New Exception("Could not find root element (Sewer ID 0).")
            ' The tree is read back only once, after all solvers have run.
            addElementTree(RootElement)

            resultCode = uds_calcLocalContrib()
            If resultCode <> 0 Then
                Throw New Exception(getErrorMessage(resultCode))
            End If
            resultCode = uds_sizeSewers()
            If resultCode <> 0 Then
                Throw New Exception(getErrorMessage(resultCode))
            End If
            resultCode = uds_calcBackwater()
            If resultCode <> 0 Then
                Throw New Exception(getErrorMessage(resultCode))
            End If
            resultCode = uds_calcExcavaton()
            If resultCode <> 0 Then
                Throw New Exception(getErrorMessage(resultCode))
            End If

            'Store all the data from the math engine into the Sewer object
            resultCode = uds_getSystemParam(sysParam)
            If resultCode <> 0 Then
                Throw New Exception("Could not retrieve system parameters: " & resultCode.ToString)
            End If

            ' Same copy-back order as RunModel: system parameters first, then all elements, then
            ' the hash.
            CType(targetSystem, QUALEZASystem).fromMathObj(sysParam) 'Updates sys param.
            retrieveElementTree(RootElement) 'Updates everyhting else
            QUALEZA_Constants.ChangeHash(CType(targetSystem, QUALEZASystem).computeHash())
            resultMessage = "Model ran Sucessfully"
        Catch ex As Exception
            ' Any failure becomes the return text. The caller gets a string, not an exception.
            resultMessage = ex.Message
        End Try

        Try
            Dim msgCode As Integer = uds_finialize()
            If msgCode <> 0 Then
                Throw New Exception(msgCode.ToString)
            End If
        Catch ex As Exception
            ' A finalize failure replaces the earlier message, even when the run itself succeeded.
            resultMessage = "Could not finalize math engine: " & ex.Message
        End Try
        Return resultMessage
    End Function


    ''' <summary>
    ''' Splits a code into thousands (which solver), tens (which routine) and units (which
    ''' condition). For example, 2253 gives thirdCode 2000, secondaryCode 250 and initCode 3,
    ''' producing "Sewer Sizer/Network Solver Failed (2253): Bad element ID while sizing the sewer."
    ''' </summary>
    Public Function getErrorMessage(ByVal errorCode As Integer) As String
        If errorCode = 0 Then Return "Success!"
        Dim initCode As Integer
        Dim secondaryCode As Integer
        Dim thirdCode As Integer
        ' errorCode / 1000 is floating-point division, so Floor drops the remainder. For 2253 this
        ' gives 2.253, then 2, then 2000. A negative code such as -1 gives -1000 here and returns
        ' the unknown-error text from the first Select.
        thirdCode = CInt(Math.Floor(errorCode / 1000) * 1000)
        ' Floor of errorCode/10 times 10 keeps tens and up; subtracting thirdCode leaves only the
        ' hundreds and tens. For 2253, 2250 - 2000 = 250.
        secondaryCode = CInt(Math.Floor(errorCode / 10) * 10 - thirdCode)
        initCode = errorCode - thirdCode - secondaryCode

        Dim errorString As String
        ' Only 0 to 4000 in steps of 1000 are known. Any other thousands value returns at once
        ' with just the raw code.
        Select Case thirdCode
            Case 0 : errorString = "Initialization Error"
            Case 1000 : errorString = "Rational Method Solver Failed"
            Case 2000 : errorString = "Sewer Sizer/Network Solver Failed"
            Case 3000 : errorString = "Backwater solver failed"
            Case 4000 : errorString = "Excavation estimate failed"
            Case Else : Return "Unknown Error- " & errorCode.ToString
        End Select

        errorString &= " (" & errorCode.ToString & "): "
        ' The units digit names the failure condition.
        Select Case initCode
            Case -1 : errorString &= "Memory management error (out of memory?)"
            Case 0 : errorString &= "Success(?!?!) (" & initCode.ToString & ")"
            Case 1 : errorString &= "Model not initialized"
            Case 2 : errorString &= "Bad parent ID"
            Case 3 : errorString &= "Bad element ID"
            Case 4 : errorString &= "Invalid Input detected"
            Case 5 : errorString &= "Solver failed"
            Case Else : errorString &= "Unknown error condition"
        End Select

        ' Routine codes are multiples of 50. Any tens value not listed, including 0, is reported
        ' as an undocumented function.
        Select Case secondaryCode
            Case 50 : errorString &= " while calculating local flow contribution."
            Case 100 : errorString &= " while calculating Basin Tc and Intensity from known flow."
            Case 150 : errorString &= " while calculating peak flow at manhole."
            Case 200 : errorString &= " while calculating Manhole Tc and Intensity from known flow."
            Case 250 : errorString &= " while sizing the sewer."
            Case 300 : errorString &= " while solving flow conditions in the sewer."
            Case 350 : errorString &= " while calculating manhole backwater conditions."
            Case 400 : errorString &= " while calculating pressurized conditions."
            Case 450 : errorString &= " while calculating subcritical backwater conditions."
            Case 500 : errorString &= " while calculating supercritical backwater conditions."
            Case Else : errorString &= " in undocumented function."
        End Select

        Return errorString
    End Function

    ''' <summary>
    ''' Reads the whole template file into a new StringWriter. On any read error it shows the
    ''' message in a message box and returns Nothing instead of throwing.
    ''' </summary>
    Public Function loadTemplate(ByRef filename As String) As IO.StringWriter
        Dim stringWriter As IO.StringWriter = Nothing
        Dim fileStream As FileStream = Nothing
        Dim streamReader As StreamReader = Nothing
        Try
            ' Opened read-only, so the template file itself is never modified.
            fileStream = New FileStream(filename, FileMode.Open, FileAccess.Read)
            streamReader = New StreamReader(fileStream)
            'Place the Template in a string
            Dim templateString As String = streamReader.ReadToEnd
            ' A StringWriter is used so callers can edit the text in place through
            ' GetStringBuilder.Replace.
            stringWriter = New StringWriter()
            stringWriter.Write(templateString)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' The reader is closed whether or not the read succeeded.
        If streamReader IsNot Nothing Then
            streamReader.Close()
            streamReader = Nothing
        End If
        If fileStream IsNot Nothing Then
            fileStream = Nothing
        End If
        Return stringWriter
    End Function
    ''' <summary>
    ''' Builds the report by filling marker comments in template.html and writes one or three files.
    ''' Each section replaces the TABLES marker with its own HTML followed by the marker again, so
    ''' later sections land after earlier ones. insertTOCEntry does the same for the contents
    ''' marker. Returns True after writing; errors propagate to the caller.
    ''' </summary>
    Public Function make_HTML(ByRef TargetSystem As TELRORIA.FSASystem, ByVal filename As String) As Boolean
        ' Relies on an implicit narrowing conversion. A target that is not a QUALEZASystem fails
        ' here with a cast error.
        Dim tmpSystem As QUALEZASystem = TargetSystem
        Dim stringWriter As IO.StringWriter = Nothing
        Dim fileWriter As FileStream = Nothing
        Dim streamWriter As StreamWriter = Nothing
        Dim orderedKeys() As String = Nothing
        Try
            ' Depth-first list of element keys that every section table follows. When there is no
            ' root manhole/sewer element the list is Nothing and no file is written.
            orderedKeys = putElementsInOrder(tmpSystem)
            If orderedKeys Is Nothing Then Throw New Exception("No Data to Write!")

            'Create the StringWriter from the template
            stringWriter = loadTemplate(System.Windows.Forms.Application.StartupPath & "/template.html")
            'Document Title
            Dim docTitle As String = getHTMLTitle(tmpSystem, orderedKeys)
            ' The title, info and summary markers each appear once and are filled once on the
            ' first page.
            stringWriter.GetStringBuilder.Replace("<!-- UDS2010:DOCTITLE -->", docTitle)

            Dim HTMLCode As String = getModelHeaderInfo(tmpSystem, orderedKeys)
            stringWriter.GetStringBuilder.Replace("<!-- UDS2010:INFO -->", HTMLCode)

            HTMLCode = getSystemHeaderInfo(tmpSystem, orderedKeys)
            stringWriter.GetStringBuilder.Replace("<!-- UDS2010:SUMMARY -->", HTMLCode)

            'System Input Data
            HTMLCode = "<span style=""font-style:italic;"">Top</span><br/>"
            ' Each call adds an anchor div before the TABLES marker and a link before the TOC
            ' marker. The entries appear in call order.
            insertTOCEntry(HTMLCode, "documentTop", stringWriter)
            insertTOCEntry("System Input", "systemInput", stringWriter)

            HTMLCode = getSystemInfo(tmpSystem, orderedKeys)
            ' Re-appending the marker after the section keeps the insertion point at the end for
            ' the next section.
            HTMLCode = HTMLCode & vbCrLf & "<!-- UDS2010:TABLES -->"
            stringWriter.GetStringBuilder.Replace("<!-- UDS2010:TABLES -->", HTMLCode)

            ' Or evaluates both options; the manhole input table is written if either is set.
            If QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.MNHLBasins) Or QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.MNHLElev) Then
                insertTOCEntry("Manhole Input", "manholeInput", stringWriter)
                HTMLCode = getManholeInput(tmpSystem, orderedKeys)
                HTMLCode = HTMLCode & vbCrLf & "<!-- UDS2010:TABLES -->"
                stringWriter.GetStringBuilder.Replace("<!-- UDS2010:TABLES -->", HTMLCode)
            End If

            If QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.MNHLHydro) Then
                insertTOCEntry("Manhole Output", "manholeOutput", stringWriter)
                HTMLCode = getManholeOutput(tmpSystem, orderedKeys)
                HTMLCode = HTMLCode & vbCrLf & "<!-- UDS2010:TABLES -->"
                stringWriter.GetStringBuilder.Replace("<!-- UDS2010:TABLES -->", HTMLCode)
            End If

            ' With Multi-Page HTML (flag 1) the sewer and the summary sections go to pages 2 and 3, each
            ' from the template with the title, written beside the first with the page number added to
            ' the name and linked from its contents.
            Dim lastPage As Integer = If(QUALEZA_Constants.ModelOptsArray(1), 2, 0)
            ' Without multi-page output all three slots point at the same writer, so the page-2
            ' and page-3 sections below go into the first page and only that one file is written.
            ' With it, slots 1 and 2 are replaced by fresh templates in the loop.
            Dim pages() As IO.StringWriter = {stringWriter, stringWriter, stringWriter}
            Dim pageNames() As String = {filename, Nothing, Nothing}
            For page As Integer = 1 To lastPage
                ' ChangeExtension with Nothing strips the extension. For example, report.html
                ' gives report_2.html for page index 1 and report_3.html for page index 2.
                pageNames(page) = IO.Path.ChangeExtension(filename, Nothing) & "_" & (page + 1) & IO.Path.GetExtension(filename)
                ' Extra pages get only the document title; their info and summary markers are left
                ' in place.
                pages(page) = loadTemplate(System.Windows.Forms.Application.StartupPath & "/template.html")
                pages(page).GetStringBuilder.Replace("<!-- UDS2010:DOCTITLE -->", docTitle)
                ' The page link is added to the first page's contents only, using the bare file
                ' name, so the pages must stay in the same folder.
                stringWriter.GetStringBuilder.Replace("<!-- UDS2010:TOC -->", "<a href=""" & IO.Path.GetFileName(pageNames(page)) & """>Pg. " & (page + 1) & "</a><br/>" & vbCrLf & "<!-- UDS2010:TOC -->")
            Next

            If QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.SWRSElev) Then
                ' The three sewer sections go to page index 1, which is the first page itself in
                ' single-page mode.
                insertTOCEntry("Sewer Input", "sewerInput", pages(1))
                HTMLCode = getSewerInput(tmpSystem, orderedKeys)
                HTMLCode = HTMLCode & vbCrLf & "<!-- UDS2010:TABLES -->"
                pages(1).GetStringBuilder.Replace("<!-- UDS2010:TABLES -->", HTMLCode)
            End If

            If QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.SWRSFlow) Then
                insertTOCEntry("Sewer Flow", "sewerFlow", pages(1))
                HTMLCode = getSewerFlow(tmpSystem, orderedKeys)
                HTMLCode = HTMLCode & vbCrLf & "<!-- UDS2010:TABLES -->"
                pages(1).GetStringBuilder.Replace("<!-- UDS2010:TABLES -->", HTMLCode)
            End If

            If QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.SWRSDims) Then
                insertTOCEntry("Sewer Sizing", "sewerSizing", pages(1))
                HTMLCode = getSewerSizing(tmpSystem, orderedKeys)
                HTMLCode = HTMLCode & vbCrLf & "<!-- UDS2010:TABLES -->"
                pages(1).GetStringBuilder.Replace("<!-- UDS2010:TABLES -->", HTMLCode)
            End If

            If QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.SUMHGL) Or QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.SUMEGL) Then
                ' Grade-line and excavation sections go to page index 2, the third file in
                ' multi-page mode.
                insertTOCEntry("EGL/HGL Summary", "eglSummary", pages(2))
                HTMLCode = getEGLData(tmpSystem, orderedKeys)
                HTMLCode = HTMLCode & vbCrLf & "<!-- UDS2010:TABLES -->"
                pages(2).GetStringBuilder.Replace("<!-- UDS2010:TABLES -->", HTMLCode)
            End If

            If QUALEZA_Constants.ManageModelOpts(QUALEZA_Constants.rpt_option_index.SUMEXINFO) Then
                insertTOCEntry("Excavation Estimate", "excavationEstimate", pages(2))
                HTMLCode = getExcavationData(tmpSystem, orderedKeys)
                HTMLCode = HTMLCode & vbCrLf & "<!-- UDS2010:TABLES -->"
                pages(2).GetStringBuilder.Replace("<!-- UDS2010:TABLES -->", HTMLCode)
            End If


            'Write the File (each page)
            For page As Integer = 0 To lastPage
                ' FileMode.Create overwrites an existing file of the same name. The page with
                ' index 0 uses the name from the dialog unchanged.
                fileWriter = New FileStream(pageNames(page), FileMode.Create)
                streamWriter = New StreamWriter(fileWriter)
                streamWriter.Write(pages(page).ToString)
                streamWriter.Flush()
                ' Closing the writer also closes its FileStream. Setting it to Nothing tells the
                ' Finally block there is nothing left to close.
                streamWriter.Close()
                streamWriter = Nothing
            Next
            ' Reached only when every page was written.
            Return True

        Finally
            ' Only runs cleanup when a write failed midway. The exception still propagates after
            ' the writer is closed.
            If Not streamWriter Is Nothing Then
                streamWriter.Flush()
                streamWriter.Close()
                streamWriter = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Title text: the model's friendly name, the system name and the current time. Both
    ''' orderedKeys and the later parameters are unused here.
    ''' </summary>
    Private Function getHTMLTitle(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.Write(Me.FriendlyName & " Results: ")
        stringWriter.Write(Target_NudsSystem.Name & " ")
        ' Month/day/year with a 24-hour clock. WriteLine adds a newline after the time.
        stringWriter.WriteLine(Date.Now.ToString("MM/dd/yyyy HH:mm"))
        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' Program name with assembly version and the run time, wrapped in one paragraph.
    ''' </summary>
    Private Function getModelHeaderInfo(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.Write("<p>")
        stringWriter.WriteLine("<span style=""font-weight:bold;"">Program: <br/></span>")
        ' The version comes from the assembly running this code, so it changes with each build of
        ' this module.
        stringWriter.Write("<span style=""font-size:small;"">" & Me.FriendlyName & " " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "</span>")
        stringWriter.WriteLine("<br/>")
        stringWriter.WriteLine("<span style=""font-weight:bold;"">Run Date: <br/></span>")
        ' Date.Now.ToString uses the current culture's date format, unlike the fixed format in the
        ' title.
        stringWriter.Write("<span style=""font-size:small;"">" & Date.Now.ToString & "</span>")
        stringWriter.WriteLine("<br/>")
        stringWriter.Write("</p>")
        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' Summary block with the system's name and description.
    ''' </summary>
    Private Function getSystemHeaderInfo(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.WriteLine("<h2>QualeZa Results Summary</h2>")
        stringWriter.Write("<span style=""font-weight:bold;"">Project Title: </span>")
        stringWriter.Write(Target_NudsSystem.Name)
        stringWriter.WriteLine("<br/>")
        stringWriter.Write("<span style=""font-weight:bold;"">Project Description: </span>")
        stringWriter.Write(Target_NudsSystem.Description)
        stringWriter.WriteLine("<br/>")
        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' For example, ("Sewer Flow", "sewerFlow") inserts &lt;div id="sewerFlow"/&gt; before the
    ''' TABLES marker and a link to #sewerFlow before the TOC marker. Both markers are put back, so
    ''' repeated calls append in order.
    ''' </summary>
    Private Sub insertTOCEntry(ByVal friendlyName As String, ByVal codeName As String, ByRef String_Writer As IO.StringWriter)
        Dim HTMLCode As String
        HTMLCode = "<div id=""" & codeName & """/>" & vbCrLf & "<!-- UDS2010:TABLES -->"
        String_Writer.GetStringBuilder.Replace("<!-- UDS2010:TABLES -->", HTMLCode)
        HTMLCode = "<a href=""#" & codeName & """>" & friendlyName & "</a><br/>" & vbCrLf & "<!-- UDS2010:TOC -->"
        String_Writer.GetStringBuilder.Replace("<!-- UDS2010:TOC -->", HTMLCode)
    End Sub

    ''' <summary>
    ''' System-wide inputs: rainfall settings, rational-method limits, sizing limits and the
    ''' tailwater elevation. The values are printed as stored on the system.
    ''' </summary>
    Private Function getSystemInfo(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.WriteLine("<hr/>")
        stringWriter.WriteLine("<h2>System Input Summary</h2>")
        stringWriter.WriteLine("<h3>Rainfall Parameters</h3>")
        stringWriter.WriteLine("<p>")
        stringWriter.WriteLine("<span style=""font-weight:bold;"">&nbsp;&#09;Rainfall Return Period: </span>")
        ' The return period is written with WriteLine, so a newline follows the value inside the
        ' paragraph.
        stringWriter.WriteLine(Target_NudsSystem.retPd)
        stringWriter.WriteLine("<br/>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Rainfall Calculation Method: </span>")
        stringWriter.Write(Target_NudsSystem.IType.ToString())
        stringWriter.WriteLine("</p>")


        ' Table intensity prints the seven time/intensity rows (5 to 120 minutes). Any other
        ' method prints the one-hour depth and the A, B and C constants instead.
        If Target_NudsSystem.IType = UDSMathStructures.IntensityMethod.Table Then
            'Make a little table for it.
            '5,10,20,30,40,60,120 minutes
            stringWriter.WriteLine("<table border=""1"">")
            stringWriter.WriteLine("<tr>")

            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write("<span style=""font-weight:bold;"">Time</span>")
            stringWriter.WriteLine("</td>")

            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write("<span style=""font-weight:bold;"">Intensity</span>")
            stringWriter.WriteLine("</td>")

            stringWriter.WriteLine("</tr>")

            stringWriter.WriteLine("<tr>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write("<span style=""font-weight:bold;"">5</span>")
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write(Target_NudsSystem.ITable_005)
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("</tr>")
            stringWriter.WriteLine("<tr>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write("<span style=""font-weight:bold;"">10</span>")
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write(Target_NudsSystem.ITable_010)
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("</tr>")
            stringWriter.WriteLine("<tr>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write("<span style=""font-weight:bold;"">20</span>")
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write(Target_NudsSystem.ITable_020)
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("</tr>")
            stringWriter.WriteLine("<tr>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write("<span style=""font-weight:bold;"">30</span>")
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write(Target_NudsSystem.ITable_030)
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("</tr>")
            stringWriter.WriteLine("<tr>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write("<span style=""font-weight:bold;"">40</span>")
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write(Target_NudsSystem.ITable_040)
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("</tr>")
            stringWriter.WriteLine("<tr>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write("<span style=""font-weight:bold;"">60</span>")
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write(Target_NudsSystem.ITable_060)
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("</tr>")
            stringWriter.WriteLine("<tr>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write("<span style=""font-weight:bold;"">120</span>")
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("<td align= ""center"">")
            stringWriter.Write(Target_NudsSystem.ITable_120)
            stringWriter.WriteLine("</td>")
            stringWriter.WriteLine("</tr>")
            stringWriter.WriteLine("</table>")
        Else
            ' Formula branch: the same four values for every non-table method.
            stringWriter.WriteLine("<p>")
            stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;One Hour Depth (in): </span>")
            stringWriter.Write(Target_NudsSystem.IForm_P1)
            stringWriter.WriteLine("<br/>")
            stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Rainfall Constant ""A"": </span>")
            stringWriter.Write(Target_NudsSystem.IForm_A)
            stringWriter.WriteLine("<br/>")
            stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Rainfall Constant ""B"": </span>")
            stringWriter.Write(Target_NudsSystem.IForm_B)
            stringWriter.WriteLine("<br/>")
            stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Rainfall Constant ""C"": </span>")
            stringWriter.Write(Target_NudsSystem.IForm_C)
            stringWriter.WriteLine("</p>")

        End If
        ' Rational method limits shown as entered.
        stringWriter.WriteLine("<h3>Rational Method Constraints</h3>")
        stringWriter.WriteLine("<p>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Minimum Urban Runoff Coeff.: </span>")
        stringWriter.Write(Target_NudsSystem.Cu)
        stringWriter.WriteLine("<br/>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Maximum Rural Overland Len. (ft): </span>")
        stringWriter.Write(Target_NudsSystem.Lmax_r)
        stringWriter.WriteLine("<br/>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Maximum Urban Overland Len. (ft): </span>")
        stringWriter.Write(Target_NudsSystem.Lmax_u)
        stringWriter.WriteLine("<br/>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Used ZENDELIX Tc. Maximum: </span>")
        ' Any value other than No prints "Yes", so an unset or unexpected value also reads as Yes.
        If Target_NudsSystem.ZENDELIXTc <> QUALEZASystem.YesNo.No Then
            stringWriter.Write("Yes")
        Else
            stringWriter.Write("No")
        End If
        stringWriter.WriteLine("</p>")

        stringWriter.WriteLine("<h3>Sizer Constraints</h3>")
        stringWriter.WriteLine("<p>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Minimum Sewer Size (in): </span>")
        stringWriter.Write(Target_NudsSystem.Dmin)
        stringWriter.WriteLine("<br/>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Maximum Depth to Rise Ratio: </span>")
        stringWriter.Write(Target_NudsSystem.Kd)
        stringWriter.WriteLine("<br/>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Maximum Flow Velocity (fps): </span>")
        stringWriter.Write(Target_NudsSystem.Vmax)
        stringWriter.WriteLine("<br/>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Minimum Flow Velocity (fps): </span>")
        stringWriter.Write(Target_NudsSystem.Vmin)
        stringWriter.WriteLine("<br/>")
        stringWriter.WriteLine("</p>")
        stringWriter.WriteLine("<h3>Backwater Calculations: </h3>")
        stringWriter.WriteLine("<p>")
        stringWriter.Write("<span style=""font-weight:bold;"">&nbsp;&#09;Tailwater Elevation (ft): </span>")
        ' HGL_o is the text written by RunModel or ModelLite from the tailwater depth.
        stringWriter.Write(Target_NudsSystem.HGL_o)
        stringWriter.WriteLine("<br/>")
        stringWriter.WriteLine("</p>")

        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' One table row per element in depth-first order, including the outfall root, which the sewer
    ''' tables below leave out.
    ''' </summary>
    Private Function getManholeInput(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.WriteLine("<hr/>")
        stringWriter.WriteLine("<h2>Manhole Input Summary:</h2>")
        ' The group header colspans (2 + 2 + 7 = 11) must match the 11 column headers below. A
        ' column added to the row HTML needs both headers changed.
        stringWriter.WriteLine("<table border=""1"" width=""100%"">")
        stringWriter.WriteLine("<tr>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""><span style=""font-weight:bold;"">Given Flow</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""7""><span style=""font-weight:bold;"">Sub Basin Information</span></td>")
        stringWriter.WriteLine("</tr>")
        stringWriter.WriteLine("<tr>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Element<br/>Name</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Ground<br/>Elevation<br/>(ft)</span></td>")

        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Total<br/>Known<br/>Flow (cfs)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Local<br/>Contribution<br/>(cfs)</span></td>")

        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Drainage<br/>Area<br/>(Ac.)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Runoff<br/>Coefficient</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">5yr<br/>Coefficient</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Overland<br/>Length<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Overland<br/>Slope<br/>(%)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Gutter<br/>Length<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Gutter<br/>Velocity<br/>(fps)</span></td>")
        stringWriter.WriteLine("</tr>")

        ' Keys come from putElementsInOrder, so rows follow the tree, parent before children.
        For idx As Short = 0 To orderedKeys.Length - 1
            ' A key with no matching element yields Nothing and is skipped.
            Dim element As TELRORIA.FSAGUIElement = Target_NudsSystem.Elements.Item(orderedKeys(idx))
            If element IsNot Nothing Then
                ' The cast always succeeds for these keys, because putElementsInOrder only
                ' collects manhole/sewer elements.
                Dim manholesewer As QUALEZASystem.ManholeSewer = CType(element, QUALEZASystem.ManholeSewer)
                stringWriter.WriteLine(QUALEZASystem.ManholeSewer.getManholeInputHTML(manholesewer))
            End If
        Next
        stringWriter.WriteLine("</table>")
        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' Manhole results table, plus explanatory notes when ZENDELIX checking is on.
    ''' </summary>
    Private Function getManholeOutput(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.WriteLine("<hr/>")
        stringWriter.WriteLine("<h2>Manhole Output Summary:</h2>")
        stringWriter.WriteLine("<table border=""1"" width=""100%"">")
        stringWriter.WriteLine("<tr>")
        ' Group colspans 1 + 5 + 4 + 1 = 11 match the 11 column headers.
        stringWriter.WriteLine("<td align= ""center"" colspan=""1""></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""5""><span style=""font-weight:bold;"">Local Contribution</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""4""><span style=""font-weight:bold;"">Total Design Flow</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""1""></td>")
        stringWriter.WriteLine("</tr>")
        stringWriter.WriteLine("<tr>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Element<br/>Name</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Overland<br/>Time<br/>(min)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Gutter<br/>Time<br/>(min)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Basin Tc<br/>(min)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Intensity<br/>(in/hr)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Local<br/>Contrib<br/>(cfs)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Coeff.<br/>Area</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Intensity<br/>(in/hr)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Manhole Tc<br/>(min)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Peak<br/>Flow<br/>(cfs)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Comment</span></td>")
        stringWriter.WriteLine("</tr>")

        ' Same order and skipping rules as the manhole input table.
        For idx As Short = 0 To orderedKeys.Length - 1
            Dim element As TELRORIA.FSAGUIElement = Target_NudsSystem.Elements.Item(orderedKeys(idx))
            If element IsNot Nothing Then
                Dim manholesewer As QUALEZASystem.ManholeSewer = CType(element, QUALEZASystem.ManholeSewer)
                stringWriter.WriteLine(QUALEZASystem.ManholeSewer.getManholeOutputHTML(manholesewer))
            End If
        Next
        stringWriter.WriteLine("</table>")

        ' These notes appear only when ZENDELIX checking is Yes.
        If Target_NudsSystem.ZENDELIXTc = QUALEZASystem.YesNo.Yes Then
            stringWriter.WriteLine("<ul>")
            stringWriter.WriteLine("<li>Basin Tc represents the time of the peak local flow contribution in a sewer.</li>")
            stringWriter.WriteLine("<li>Manhole Tc represents the time of the peak total flow in a sewer.</li>")
            stringWriter.WriteLine("<li>Overland Tc plus the Gutter Tc may not equal Basin Tc for the following reasons:")

            stringWriter.WriteLine("<ul>")
            stringWriter.WriteLine("<li>For rural areas, the catchment time of concentration is always greater than or equal to 10 minutes.</li>")
            stringWriter.WriteLine("<li>For urban areas, the catchment time of concentration is always greater than or equal to 5 minutes.</li>")
            stringWriter.WriteLine("<li>When using ZENDELIX Tc checking: The Basin Tc is always less than or equal to (10+Total Length/180) minutes.</li>")
            stringWriter.WriteLine("</ul>")

            stringWriter.WriteLine("</li>")
            stringWriter.WriteLine("</ul>")
        End If
        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' Sewer input table for every element that has a parent. The outfall root is left out because
    ''' it has no incoming sewer.
    ''' </summary>
    Private Function getSewerInput(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.WriteLine("<hr/>")
        stringWriter.WriteLine("<h2>Sewer Input Summary:</h2>")
        stringWriter.WriteLine("<table border=""1"" width=""100%"">")
        'Column headers
        stringWriter.WriteLine("<tr>")
        ' Group colspans 2 + 3 + 3 + 3 = 11 match the 11 column headers.
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""3""><span style=""font-weight:bold;"">Elevation</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""3""><span style=""font-weight:bold;"">Loss Coefficients</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""3""><span style=""font-weight:bold;"">Given Dimensions</span></td>")
        stringWriter.WriteLine("</tr>")
        'First Row
        stringWriter.WriteLine("<tr>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Element<br/>Name</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Sewer<br/>Length<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Downstream<br/>Invert<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Slope<br/>(%)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Upstream<br/>Invert<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Mannings<br/>n</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Bend<br/>Loss</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Lateral<br/>Loss</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Cross<br/>Section</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Rise<br/>(ft or in)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Span<br/>(ft or in)</span></td>")
        stringWriter.WriteLine("</tr>")
        For idx As Short = 0 To orderedKeys.Length - 1
            Dim element As TELRORIA.FSAGUIElement = Target_NudsSystem.Elements.Item(orderedKeys(idx))
            If element IsNot Nothing Then
                Dim manholesewer As QUALEZASystem.ManholeSewer = CType(element, QUALEZASystem.ManholeSewer)
                ' Only elements with a parent are written, so the root at the outfall gets no
                ' sewer row.
                If Not manholesewer.Parent Is Nothing Then

                    stringWriter.WriteLine(QUALEZASystem.ManholeSewer.getSewerInputHTML(manholesewer))
                End If
            End If
        Next
        stringWriter.WriteLine("</table>")
        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' Sewer hydraulics table followed by notes on how to read the Froude number and full flow.
    ''' </summary>
    Private Function getSewerFlow(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.WriteLine("<hr/>")
        stringWriter.WriteLine("<h2>Sewer Flow Summary:</h2>")
        stringWriter.WriteLine("<table border=""1"" width=""100%"">")
        'Column headers
        stringWriter.WriteLine("<tr>")
        ' Group colspans 1 + 2 + 2 + 4 + 3 = 12 match the 12 column headers.
        stringWriter.WriteLine("<td align= ""center"" colspan=""1""></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""><span style=""font-weight:bold;"">Full Flow Capacity</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""><span style=""font-weight:bold;"">Critical Flow</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""4""><span style=""font-weight:bold;"">Normal Flow</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""3""></td>")
        stringWriter.WriteLine("</tr>")
        'First Row
        stringWriter.WriteLine("<tr>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Element<br/>Name</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Flow<br/>(cfs)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Velocity<br/>(fps)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Depth<br/>(in)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Velocity<br/>(fps)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Depth<br/>(in)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Velocity<br/>(fps)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Froude<br/>Number</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Flow<br/>Condition</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Flow<br/>(cfs)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Surcharged<br/>Length<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Comment</span></td>")
        stringWriter.WriteLine("</tr>")

        For idx As Short = 0 To orderedKeys.Length - 1
            Dim element As TELRORIA.FSAGUIElement = Target_NudsSystem.Elements.Item(orderedKeys(idx))
            If element IsNot Nothing Then
                Dim manholesewer As QUALEZASystem.ManholeSewer = CType(element, QUALEZASystem.ManholeSewer)
                'Don't put the virtual "sewer" at the outfall. Downstream invert is enough.
                If Not manholesewer.Parent Is Nothing Then

                    stringWriter.WriteLine(QUALEZASystem.ManholeSewer.getSewerFlowHTML(manholesewer))
                End If
            End If
        Next
        stringWriter.WriteLine("</table>")
        stringWriter.WriteLine("<ul>")
        ' The notes are fixed text and appear under the table on every report that includes this
        ' section.
        stringWriter.WriteLine("<li>A Froude number of 0 indicates that pressured flow occurs (adverse slope or undersized pipe).</li>")
        stringWriter.WriteLine("<li>If the sewer is not pressurized, full flow represents the maximum gravity flow in the sewer.</li>")
        stringWriter.WriteLine("<li>If the sewer is pressurized, full flow represents the pressurized flow conditions.</li>")
        stringWriter.WriteLine("</ul>")
        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' Sizing table comparing existing, calculated and used dimensions for each sewer.
    ''' </summary>
    Private Function getSewerSizing(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.WriteLine("<hr/>")
        stringWriter.WriteLine("<h2>Sewer Sizing Summary:</h2>")
        stringWriter.WriteLine("<table border=""1"" width=""100%"">")
        'Column headers
        stringWriter.WriteLine("<tr>")
        ' Group colspans 3 + 2 + 2 + 3 + 1 = 11 match the 11 column headers.
        stringWriter.WriteLine("<td align= ""center"" colspan=""3""></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""><span style=""font-weight:bold;"">Existing</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""><span style=""font-weight:bold;"">Calculated</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""3""><span style=""font-weight:bold;"">Used</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""1""></td>")
        stringWriter.WriteLine("</tr>")
        'First Row
        stringWriter.WriteLine("<tr>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Element<br/>Name</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Peak<br/>Flow<br/>(cfs)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Cross<br/>Section</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Rise</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Span</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Rise</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Span</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Rise</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Span</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Area<br/>(ft^2)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Comment</span></td>")
        stringWriter.WriteLine("</tr>")

        For idx As Short = 0 To orderedKeys.Length - 1
            Dim element As TELRORIA.FSAGUIElement = Target_NudsSystem.Elements.Item(orderedKeys(idx))
            If element IsNot Nothing Then
                Dim manholesewer As QUALEZASystem.ManholeSewer = CType(element, QUALEZASystem.ManholeSewer)
                'Don't put the virtual "sewer" at the outfall.
                If Not manholesewer.Parent Is Nothing Then

                    stringWriter.WriteLine(QUALEZASystem.ManholeSewer.getSewerSizingHTML(manholesewer))
                End If
            End If
        Next
        stringWriter.WriteLine("</table>")
        stringWriter.WriteLine("<ul>")
        ' Fixed notes written under every sizing table.
        stringWriter.WriteLine("<li>Calculated diameter was determined by sewer hydraulic capacity rounded up to the nearest commercially available size.</li>")
        stringWriter.WriteLine("<li>Sewer sizes should not decrease downstream.</li>")
        stringWriter.WriteLine("<li>All hydraulics where calculated using the 'Used' parameters.</li>")
        stringWriter.WriteLine("</ul>")
        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' Grade-line table headed by the tailwater elevation.
    ''' </summary>
    Private Function getEGLData(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.WriteLine("<hr/>")
        stringWriter.WriteLine("<h2>Grade Line Summary:</h2>")
        stringWriter.WriteLine("<p>")
        stringWriter.Write("<span style=""font-weight:bold;"">Tailwater Elevation (ft): </span>")
        ' Repeats the tailwater text from the system inputs so this section reads on its own when
        ' it sits on a separate page.
        stringWriter.Write(Target_NudsSystem.HGL_o)
        stringWriter.WriteLine("<br/>")
        stringWriter.WriteLine("</p>")
        stringWriter.WriteLine("<table border=""1"" width=""100%"">")
        'Column headers
        stringWriter.WriteLine("<tr>")
        ' Group colspans 1 + 2 + 2 + 2 + 3 = 10 match the 10 column headers.
        stringWriter.WriteLine("<td align= ""center"" colspan=""1""></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""><span style=""font-weight:bold;"">Invert Elev.</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""><span style=""font-weight:bold;"">Downstream Manhole<br/>Losses</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""><span style=""font-weight:bold;"">HGL</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""3""><span style=""font-weight:bold;"">EGL</span></td>")
        stringWriter.WriteLine("</tr>")
        'First Row
        stringWriter.WriteLine("<tr>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Element<br/>Name</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Downstream<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Upstream<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Bend<br/>Loss<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Lateral<br/>Loss<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Downstream<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Upstream<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Downstream<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Friction<br/>Loss<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Upstream<br/>(ft)</span></td>")

        stringWriter.WriteLine("</tr>")

        For idx As Short = 0 To orderedKeys.Length - 1
            Dim element As TELRORIA.FSAGUIElement = Target_NudsSystem.Elements.Item(orderedKeys(idx))
            If element IsNot Nothing Then
                Dim manholesewer As QUALEZASystem.ManholeSewer = CType(element, QUALEZASystem.ManholeSewer)
                'Don't put the virtual "sewer" at the outfall.
                If Not manholesewer.Parent Is Nothing Then

                    stringWriter.WriteLine(QUALEZASystem.ManholeSewer.getEGL_HTML(manholesewer))
                End If
            End If
        Next
        stringWriter.WriteLine("</table>")
        stringWriter.WriteLine("<ul>")
        ' Fixed notes on how the loss columns are formed.
        stringWriter.WriteLine("<li>Bend and Lateral losses only apply when there is an outgoing sewer. The system outfall, sewer #0, is not considered a sewer.</li>")
        stringWriter.WriteLine("<li>Bend loss = Bend K * V_fi ^ 2/(2*g)</li>")
        stringWriter.WriteLine("<li>Lateral loss = V_fo ^ 2/(2*g)- Junction Loss K * V_fi ^ 2/(2*g).</li>")
        stringWriter.WriteLine("<li>Friction loss is always Upstream EGL - Downstream EGL.</li>")
        stringWriter.WriteLine("</ul>")
        Return stringWriter.ToString
    End Function

    ''' <summary>
    ''' Excavation table per sewer, followed by the total volume and fixed notes on the trench
    ''' assumptions.
    ''' </summary>
    Private Function getExcavationData(ByRef Target_NudsSystem As QUALEZASystem, ByRef orderedKeys() As String) As String
        Dim stringWriter As IO.StringWriter = Nothing
        stringWriter = New StringWriter()
        stringWriter.WriteLine("<hr/>")
        stringWriter.WriteLine("<h2>Excavation Estimate:</h2>")
        stringWriter.WriteLine("<p>")
        ' Side slope and minimum width are printed as stored, with units added here.
        stringWriter.WriteLine("The trench side slope is " & Target_NudsSystem.exInfo_Ss & " ft/ft <br/>")
        stringWriter.WriteLine("The minimum trench width is " & Target_NudsSystem.exInfo_Wmin & " ft")
        stringWriter.WriteLine("</p>")
        stringWriter.WriteLine("<table border=""1"" width=""100%"">")
        'Column headers
        stringWriter.WriteLine("<tr>")
        ' Group colspans 5 + 3 + 3 + 2 = 13 match the 13 column headers.
        stringWriter.WriteLine("<td align= ""center"" colspan=""5""></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""3""><span style=""font-weight:bold;"">Downstream</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""3""><span style=""font-weight:bold;"">Upstream</span></td>")
        stringWriter.WriteLine("<td align= ""center"" colspan=""2""></td>")
        stringWriter.WriteLine("</tr>")

        'First Row
        stringWriter.WriteLine("<tr>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Element<br/>Name</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Length<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Wall<br/>(in)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Bedding<br/>(in)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Bottom<br/>Width<br/>(ft)</td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Top<br/>Width<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Trench<br/>Depth<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Cover<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Top<br/>Width<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Trench<br/>Depth<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Cover<br/>(ft)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Volume<br/>(cu. yd)</span></td>")
        stringWriter.WriteLine("<td align= ""center""><span style=""font-weight:bold;"">Comment</span></td>")
        stringWriter.WriteLine("</tr>")

        For idx As Short = 0 To orderedKeys.Length - 1
            Dim element As TELRORIA.FSAGUIElement = Target_NudsSystem.Elements.Item(orderedKeys(idx))
            If element IsNot Nothing Then
                Dim manholesewer As QUALEZASystem.ManholeSewer = CType(element, QUALEZASystem.ManholeSewer)
                'Don't put the virtual "sewer" at the outfall.
                If Not manholesewer.Parent Is Nothing Then

                    stringWriter.WriteLine(QUALEZASystem.ManholeSewer.getExcavationHTML(manholesewer))
                End If
            End If
        Next
        stringWriter.WriteLine("</table>")
        stringWriter.Write("<p>")
        stringWriter.Write("<span style=""font-weight:bold;"">Total earth volume for sewer trenches = </span>")
        ' The system total is divided by 27, the number of cubic feet in a cubic yard, and rounded
        ' to a whole number. For example, 5400 becomes "200".
        stringWriter.Write((Target_NudsSystem.exInfo_Vol / 27).ToString("0"))
        stringWriter.Write(" cubic yards.")
        stringWriter.WriteLine("</p>")
        stringWriter.WriteLine("<ul>")
        ' Fixed notes stating the trench width, wall and bedding rules.
        stringWriter.WriteLine("<li>The trench was estimated to have a bottom width equal to the outer pipe diameter plus 36 inches. </li>")
        stringWriter.WriteLine("<li>If the calculated width of the trench bottom is less than the minimum acceptable width, the minimum acceptable width was used.</li>")

        stringWriter.WriteLine("<li>The sewer wall thickness is equal to: (equivalent diameter in inches/12)+1 inches</li>")
        stringWriter.WriteLine("<li>The sewer bedding thickness is equal to:</li>")
        stringWriter.WriteLine("<ul>")
        stringWriter.WriteLine("<li>Four inches for pipes less than 33 inches.</li>")
        stringWriter.WriteLine("<li>Six inches for pipes less than 60 inches.</li>")
        stringWriter.WriteLine("<li>Eight inches for all larger sizes.</li>")
        stringWriter.WriteLine("</ul>")
        stringWriter.WriteLine("</li>")
        stringWriter.WriteLine("</ul>")
        Return stringWriter.ToString
    End Function


    ''' <summary>
    ''' Builds the depth-first key list for the report. For each manhole/sewer element with no
    ''' parent it adds the element's key, then the keys of its subtree. For example, root A with
    ''' children B (which has child D) and C gives A, B, D, C. Child order follows the dictionary
    ''' enumeration.
    ''' </summary>
    Private Function putElementsInOrder(ByRef tmpSystem As QUALEZASystem) As String()
        Dim tmpString() As String
        Dim returnString() As String = Nothing
        'Depth first search.
        For Each fsaElement As TELRORIA.FSAGUIElement In tmpSystem.Elements.Values
            ' Every element is treated as a child to test for a parent; only parentless ones start
            ' a subtree.
            If CType(fsaElement, TELRORIA.IFSAGUIChild).Parent Is Nothing Then
                'Root Element!
                If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(fsaElement.GetType) Then
                    ' The array is created on the first root and grown by one for each later root.
                    If returnString Is Nothing Then
                        ReDim returnString(0)
                        returnString(0) = fsaElement.Key
                    Else
                        ' ReDim Preserve to the old length adds exactly one slot at the end for
                        ' the new key.
                        ReDim Preserve returnString(returnString.Length)
                        returnString(returnString.Length - 1) = fsaElement.Key
                    End If
                    ' Recursion uses the element overload below, which walks Children.
                    tmpString = putElementsInOrder(fsaElement)
                    returnString = CombineStringArray(returnString, tmpString)
                End If

            End If
        Next
        ' Returns Nothing when no root manhole/sewer element exists; make_HTML then stops with "No
        ' Data to Write!".
        Return returnString
    End Function

    ''' <summary>
    ''' Returns the keys below rootElement in pre-order, each child followed by its own subtree. It
    ''' does not include rootElement itself. Children that are not manhole/sewer elements are
    ''' skipped along with their subtrees.
    ''' </summary>
    Private Function putElementsInOrder(ByRef rootElement As TELRORIA.FSAGUIElement) As String()
        Dim tmpString() As String
        Dim returnString() As String = Nothing
        'Depth first search.
        For Each fsaElement As TELRORIA.FSAGUIElement In CType(rootElement, TELRORIA.IFSAGUIParent).Children.Values
            'SubElement!
            If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(fsaElement.GetType) Then
                ' Same grow-by-one pattern as the system overload.
                If returnString Is Nothing Then
                    ReDim returnString(0)
                    returnString(0) = fsaElement.Key
                Else
                    ReDim Preserve returnString(returnString.Length)
                    returnString(returnString.Length - 1) = fsaElement.Key
                End If
                ' The child's subtree keys are appended right after the child's own key, which
                ' gives pre-order.
                tmpString = putElementsInOrder(fsaElement)
                returnString = CombineStringArray(returnString, tmpString)
            End If
        Next
        ' A leaf returns Nothing, which CombineStringArray treats as nothing to append.
        Return returnString
    End Function
    ''' <summary>
    ''' Appends appendData to oldArray. If either is Nothing the other is returned unchanged, so
    ''' Nothing + Nothing gives Nothing.
    ''' </summary>
    Private Function CombineStringArray(ByRef oldArray() As String, ByRef appendData() As String) As String()
        If oldArray Is Nothing Then Return appendData
        If appendData Is Nothing Then Return oldArray

        ' Saved before ReDim, because it marks where the appended keys start.
        Dim oldLen As Short = oldArray.Length
        ' ReDim Preserve makes a longer array holding the old items. Since oldArray is ByRef, the
        ' caller's variable is updated to it as well. For example, lengths 2 and 3 give a new
        ' upper bound of 4, which is 5 slots.
        ReDim Preserve oldArray(oldArray.Length + appendData.Length - 1)
        For idx As Short = 0 To appendData.Length - 1
            oldArray(oldLen + idx) = appendData(idx)
        Next
        ' Callers assign this result back to their own array.
        Return oldArray
    End Function

End Class

End Namespace
