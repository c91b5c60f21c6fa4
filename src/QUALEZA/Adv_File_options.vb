''' <summary>
''' Edits a set of save, validation and load flags for file handling, moving them in and out as a
''' Boolean array indexed by blk_option_index. Import pushes an array into the radio buttons and
''' check boxes, and Export reads the controls back into a fresh array of the same length, so an
''' exported array fed back to Import selects the same radios and boxes. The CheckedChanged handlers
''' keep the controls consistent while either path runs. The radio handlers enable or clear whole
''' option panels, and the FSAP and ValidateLoad boxes gate the boxes that depend on them. Because
''' those handlers fire on each assignment, the order in which Import and the defaults menu set
''' controls decides the final state.
''' </summary>
Public Class Adv_File_options
    ''' <summary>
    ''' Shows the warning each time the form loads, before any control is on screen.
    ''' </summary>
    Private Sub Adv_File_options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MsgBox( _
        "WARNING: These tools are inteded to troubleshoot load/save problems, and to enhance file format compatibility across versions of QualeZa. Inappropriate use of these tools may result in unrecoverable loss of data.", _
        MsgBoxStyle.Exclamation, _
        "WARNING: Advanced File Options" _
        )
    End Sub

    Public Function Import(ByVal data_array() As Boolean) As Boolean
        ' Static locals keep their values across calls on the same form, so the member count of
        ' blk_option_index is worked out on the first Import and reused; temp only supplies the
        ' enum type.
        Static temp As blk_option_index
        Static size As Integer = [Enum].GetValues(temp.GetType).Length
        Try
            If Not data_array Is Nothing Then
                ' Only an array with exactly one slot per enum member is accepted. If the enum
                ' holds just the 17 members Export writes, a 16-long array returns False before
                ' any control changes.
                If data_array.Length = size Then
                    ' The save radio is stored as two flags. UsesXML wins over SaveReqdOnly, and both
                    ' False means required data and selected options.
                    If data_array(blk_option_index.UsesXML) Then
                        ' Checking this radio fires Handle_Save_Radio, which sets every save box
                        ' True. The values below are then taken from the array.
                        rdo_UseXML.Checked = True

                        ' FSAP is set before the boxes that depend on it, so its handler enables
                        ' them, or clears and disables them, before the array's own values are
                        ' written. For example, UsesXML True with every save flag False ends with
                        ' all six save boxes unchecked and the five dependents disabled, even
                        ' though the radio's handler first ticked them all.
                        chk_SaveFSAP.Checked = data_array(blk_option_index.SaveFSAP)
                        chk_SaveGDSP.Checked = data_array(blk_option_index.SaveGDSP)
                        chk_SaveEDSP.Checked = data_array(blk_option_index.SaveEDSP)
                        chk_SaveFMOD.Checked = data_array(blk_option_index.SaveFMOD)
                        chk_SavePROF.Checked = data_array(blk_option_index.SavePROF)
                        chk_SaveIMGL.Checked = data_array(blk_option_index.SaveIMGL)
                    ElseIf data_array(blk_option_index.SaveReqdOnly) Then
                        ' The Req Only radio's handler clears the save boxes and disables their
                        ' panel, so the array's six save flags are not read here.
                        rdo_SaveReqOnly.Checked = True
                    Else
                        ' This radio's handler leaves the save boxes as they were, so each is
                        ' written from the array, FSAP again first for its dependents.
                        rdo_SaveReqAndSel.Checked = True
                        chk_SaveFSAP.Checked = data_array(blk_option_index.SaveFSAP)
                        chk_SaveGDSP.Checked = data_array(blk_option_index.SaveGDSP)
                        chk_SaveEDSP.Checked = data_array(blk_option_index.SaveEDSP)

                        chk_SaveFMOD.Checked = data_array(blk_option_index.SaveFMOD)
                        chk_SavePROF.Checked = data_array(blk_option_index.SavePROF)
                        chk_SaveIMGL.Checked = data_array(blk_option_index.SaveIMGL)
                    End If

                    If data_array(blk_option_index.ValidateLoad) Then
                        ' Checking ValidateLoad first lets its handler enable VerboseValidate
                        ' before the verbose flag is applied. When validation is off, the array's
                        ' verbose flag is ignored and both boxes end False.
                        chk_ValidateLoad.Checked = True
                        chk_VerboseValidate.Checked = data_array(blk_option_index.VerboseValidate)

                    Else
                        chk_ValidateLoad.Checked = False
                        chk_VerboseValidate.Checked = False
                    End If

                    ' Load options follow the same rule. With LoadReqdOnly set, the handler
                    ' clears them and the array's values are not read.
                    If data_array(blk_option_index.LoadReqdOnly) Then
                        rdo_LoadReqOnly.Checked = True
                    Else
                        ' The load boxes are written in the same FSAP-first order as the save
                        ' boxes, for the same reason.
                        rdo_LoadReqAndSel.Checked = True
                        chk_LoadFSAP.Checked = data_array(blk_option_index.LoadFSAP)
                        chk_LoadGDSP.Checked = data_array(blk_option_index.LoadGDSP)
                        chk_LoadEDSP.Checked = data_array(blk_option_index.LoadEDSP)

                        chk_LoadFMOD.Checked = data_array(blk_option_index.LoadFMOD)
                        chk_LoadProf.Checked = data_array(blk_option_index.LoadProf)
                        chk_LoadIMGL.Checked = data_array(blk_option_index.LoadIMGL)
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any exception returns False, but controls already set before it keep their new
            ' values; nothing is rolled back.
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds a new array on each call, sized from the enum count, and uses each member's value as
    ''' its index, so the members must cover 0 to count minus one. Neither Req and Sel radio has a
    ''' slot: it is implied when UsesXML and SaveReqdOnly are both False, or when LoadReqdOnly is
    ''' False.
    ''' </summary>
    Public Function Export() As Boolean()
        Dim temp As blk_option_index
        Dim rtn(0 To [Enum].GetValues(temp.GetType).Length - 1) As Boolean
        rtn(blk_option_index.UsesXML) = rdo_UseXML.Checked
        rtn(blk_option_index.SaveReqdOnly) = rdo_SaveReqOnly.Checked
        rtn(blk_option_index.SaveFSAP) = chk_SaveFSAP.Checked
        rtn(blk_option_index.SaveGDSP) = chk_SaveGDSP.Checked
        rtn(blk_option_index.SaveEDSP) = chk_SaveEDSP.Checked

        rtn(blk_option_index.SaveFMOD) = chk_SaveFMOD.Checked
        rtn(blk_option_index.SavePROF) = chk_SavePROF.Checked
        rtn(blk_option_index.SaveIMGL) = chk_SaveIMGL.Checked
        rtn(blk_option_index.ValidateLoad) = chk_ValidateLoad.Checked
        rtn(blk_option_index.VerboseValidate) = chk_VerboseValidate.Checked
        rtn(blk_option_index.LoadReqdOnly) = rdo_LoadReqOnly.Checked
        rtn(blk_option_index.LoadFSAP) = chk_LoadFSAP.Checked
        rtn(blk_option_index.LoadGDSP) = chk_LoadGDSP.Checked
        rtn(blk_option_index.LoadEDSP) = chk_LoadEDSP.Checked

        rtn(blk_option_index.LoadFMOD) = chk_LoadFMOD.Checked
        rtn(blk_option_index.LoadProf) = chk_LoadProf.Checked
        rtn(blk_option_index.LoadIMGL) = chk_LoadIMGL.Checked

        Return rtn
    End Function

    ''' <summary>
    ''' All three save radios route to one handler, which reads which radio is checked rather than
    ''' which one fired, so the result depends only on the final radio state.
    ''' </summary>
    Private Sub rdo_SaveReqAndSel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_SaveReqAndSel.CheckedChanged
        Handle_Save_Radio()
    End Sub
    Private Sub rdo_SaveReqOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_SaveReqOnly.CheckedChanged
        Handle_Save_Radio()
    End Sub
    Private Sub rdo_UseXML_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_UseXML.CheckedChanged
        Handle_Save_Radio()
    End Sub
    Private Sub rdo_LoadReqAndSel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_LoadReqAndSel.CheckedChanged
        Handle_Load_Radio()
    End Sub
    Private Sub rdo_LoadReqOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_LoadReqOnly.CheckedChanged
        Handle_Load_Radio()
    End Sub

    ''' <summary>
    ''' Re-enables every panel first, so an earlier Req Only choice on either side is undone before
    ''' the current radios are applied. Because pnl_LoadOpt has just been enabled, Handle_Load_Radio
    ''' must run next to disable it again when load Req Only is checked. With Req and Sel checked,
    ''' neither branch below runs: the save boxes keep their values and the panel stays enabled.
    ''' </summary>
    Private Sub Handle_Save_Radio()
        pnl_Load.Enabled = True
        pnl_LoadOpt.Enabled = True
        pnl_LoadrdoSel.Enabled = True

        pnl_Save.Enabled = True
        Pnl_SaveOpt.Enabled = True
        pnl_SaveRdoSel.Enabled = True

        'Choose load radio
        Handle_Load_Radio()

        'If the Req Only button is checked,
        'disable and clear the options
        If rdo_SaveReqOnly.Checked Then
            ' Clearing FSAP here also fires its handler, which disables the five dependent save
            ' boxes as well as the panel.
            chk_SaveEDSP.Checked = False
            chk_SaveFMOD.Checked = False
            chk_SaveFSAP.Checked = False
            chk_SaveGDSP.Checked = False
            chk_SaveIMGL.Checked = False
            chk_SavePROF.Checked = False

            Pnl_SaveOpt.Enabled = False

        ElseIf rdo_UseXML.Checked Then
            ' UsesXML forces all six save boxes on. Setting FSAP to True re-enables its dependents
            ' through its handler, and the panel stays enabled so the user can still clear boxes.
            chk_SaveEDSP.Checked = True
            chk_SaveFMOD.Checked = True
            chk_SaveFSAP.Checked = True
            chk_SaveGDSP.Checked = True
            chk_SaveIMGL.Checked = True
            chk_SavePROF.Checked = True
            Pnl_SaveOpt.Enabled = True
            chk_SaveFMOD.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' With Req Only, clears the six load boxes and disables their panel. With Req and Sel it only
    ''' re-enables, so boxes cleared by an earlier Req Only stay unchecked until the user ticks
    ''' them.
    ''' </summary>
    Private Sub Handle_Load_Radio()
        pnl_Load.Enabled = True
        pnl_LoadOpt.Enabled = True
        pnl_LoadrdoSel.Enabled = True

        If rdo_LoadReqOnly.Checked Then

            chk_LoadEDSP.Checked = False
            chk_LoadFMOD.Checked = False
            chk_LoadFSAP.Checked = False
            chk_LoadGDSP.Checked = False
            chk_LoadIMGL.Checked = False
            chk_LoadProf.Checked = False

            pnl_LoadOpt.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Unchecking FSAP clears and disables the five save boxes that depend on it. Checking it
    ''' re-enables them but leaves them unchecked, so each must be ticked again.
    ''' </summary>
    Private Sub chk_SaveFSAP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_SaveFSAP.CheckedChanged
        'Disable options requiring chk_SaveFSAP if it is unchecked
        If Not chk_SaveFSAP.Checked Then
            chk_SaveEDSP.Checked = False
            chk_SaveEDSP.Enabled = False

            chk_SaveGDSP.Checked = False
            chk_SaveGDSP.Enabled = False

            chk_SaveFMOD.Checked = False
            chk_SaveFMOD.Enabled = False

            chk_SavePROF.Checked = False
            chk_SavePROF.Enabled = False

            chk_SaveIMGL.Checked = False
            chk_SaveIMGL.Enabled = False

        Else 'Enable chk_SaveFSAP Options
            chk_SaveEDSP.Enabled = True
            chk_SaveGDSP.Enabled = True
            chk_SaveFMOD.Enabled = True
            chk_SavePROF.Enabled = True
            chk_SaveIMGL.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Applies the same dependency rule to the load boxes, with LoadProf in the place of SavePROF.
    ''' </summary>
    Private Sub chk_LoadFSAP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_LoadFSAP.CheckedChanged
        'Disable options requiring chk_LoadFSAP if it is unchecked
        If Not chk_LoadFSAP.Checked Then
            chk_LoadEDSP.Checked = False
            chk_LoadEDSP.Enabled = False

            chk_LoadGDSP.Checked = False
            chk_LoadGDSP.Enabled = False

            chk_LoadFMOD.Checked = False
            chk_LoadFMOD.Enabled = False

            chk_LoadProf.Checked = False
            chk_LoadProf.Enabled = False

            chk_LoadIMGL.Checked = False
            chk_LoadIMGL.Enabled = False

        Else 'Enable chk_LoadFSAP Options
            chk_LoadEDSP.Enabled = True
            chk_LoadGDSP.Enabled = True
            chk_LoadFMOD.Enabled = True
            chk_LoadProf.Enabled = True
            chk_LoadIMGL.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' VerboseValidate can only be True while ValidateLoad is True; unchecking validation forces it
    ''' False and locks it.
    ''' </summary>
    Private Sub chk_ValidateLoad_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_ValidateLoad.CheckedChanged
        'Disable options requiring chk_ValidateLoad if it is unchecked
        If Not chk_ValidateLoad.Checked Then
            chk_VerboseValidate.Checked = False
            chk_VerboseValidate.Enabled = False
        Else
            chk_VerboseValidate.Enabled = True
        End If
    End Sub

    Private Sub btn_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_save.Click
        ' Reports OK to the code that showed the form; the controls' current state is what Export
        ' will then return.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        ' Reports Cancel without resetting any control, so a later Export would still return the
        ' edited choices.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Mnu_RestDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mnu_RestDefaults.Click
        ' Only a Yes answer changes anything. Selecting Req and Sel, when it changes, runs
        ' Handle_Save_Radio, which re-enables the save panel before the boxes are set. FSAP is
        ' ticked before its dependents so its handler enables them first, and the load side
        ' follows the same order. ValidateLoad is set before VerboseValidate.
        If MsgBox("Are you sure you wish to restore the default values?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            'Restore Default values
            rdo_SaveReqAndSel.Checked = True

            chk_SaveFSAP.Checked = True
            chk_SaveGDSP.Checked = True
            chk_SaveEDSP.Checked = True
            chk_SaveFMOD.Checked = True
            chk_SavePROF.Checked = True
            chk_SaveIMGL.Checked = True

            rdo_LoadReqAndSel.Checked = True

            chk_ValidateLoad.Checked = True
            chk_VerboseValidate.Checked = False

            chk_LoadFSAP.Checked = True
            chk_LoadGDSP.Checked = True
            chk_LoadEDSP.Checked = True
            chk_LoadFMOD.Checked = True
            chk_LoadProf.Checked = True
            chk_LoadIMGL.Checked = True

        End If
    End Sub
End Class
