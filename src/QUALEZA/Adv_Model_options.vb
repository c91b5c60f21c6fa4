''' <summary>
''' A Windows Forms dialog for choosing how a report is produced (none, single HTML or multiple
''' HTML) and which manhole, sewer and summary details it includes. Event handlers keep the controls
''' consistent: the report radio buttons relabel and enable or disable the three panels, and each
''' parent checkbox gates its child checkboxes. Export packs the current choices into a 13-element
''' Boolean array, and Import restores them from an array with the same index layout. The OK button
''' closes the dialog only when ValidateChecks passes.
''' </summary>
Public Class Adv_Model_options

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' All three report radio buttons share ManageRadio, which reads only the current radio states,
    ''' so repeated calls during one switch end in the same control state.
    ''' </summary>
    Private Sub Rdo_RptSngHTML_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Rdo_RptSngHTML.CheckedChanged
        ManageRadio()
    End Sub

    Private Sub Rdo_RptMultHTML_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Rdo_RptMultHTML.CheckedChanged
        ManageRadio()
    End Sub

    Private Sub Rdo_RptOff_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Rdo_RptOff.CheckedChanged
        ManageRadio()
    End Sub

    ''' <summary>
    ''' Checking this box selects single HTML, checks every detail box and locks the panels so the
    ''' selection can't be edited. Unchecking it unlocks the panels, unless reporting is off.
    ''' </summary>
    Private Sub chk_FinalReport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_FinalReport.CheckedChanged
        If chk_FinalReport.Checked Then
            Rdo_RptSngHTML.Checked = True
            chk_Manholes.Checked = True
            chk_MnhlElev.Checked = True
            chk_MnhlHydro.Checked = True
            chk_basinInfo.Checked = True
            chk_Sewers.Checked = True
            chk_SewerDim.Checked = True
            chk_SewerElev.Checked = True
            chk_SewerFlow.Checked = True
            chk_ExInfo.Checked = True
            chk_EGL.Checked = True
            chk_HGL.Checked = True

            ' These lines must follow the radio change, because setting Rdo_RptSngHTML can run
            ' ManageRadio, which re-enables the panels.
            Pnl_Manholes.Enabled = False
            Pnl_Sewers.Enabled = False
            Pnl_Summary.Enabled = False
        ElseIf Not Rdo_RptOff.Checked Then
            Pnl_Manholes.Enabled = True
            Pnl_Sewers.Enabled = True
            Pnl_Summary.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Sets panel captions and enabled states from the selected report mode. Only the multiple-HTML
    ''' mode adds page numbers to the captions, one page per panel.
    ''' </summary>
    Private Sub ManageRadio()

        If Rdo_RptOff.Checked Then
            lbl_Manholes.Text = "Manhole Reports"
            lbl_sewers.Text = "Sewer Reports"
            lbl_summary.Text = "Summary Reports"

            ' Unchecking chk_Manholes and chk_Sewers raises their handlers when the value changes,
            ' and those handlers also clear and disable the child boxes.
            chk_EGL.Checked = False
            chk_ExInfo.Checked = False
            chk_HGL.Checked = False
            chk_Manholes.Checked = False
            chk_Sewers.Checked = False

            Pnl_Manholes.Enabled = False
            Pnl_Sewers.Enabled = False
            Pnl_Summary.Enabled = False
        ElseIf Rdo_RptMultHTML.Checked Then
            lbl_Manholes.Text = "Manhole Reports (Pg. 1)"
            lbl_sewers.Text = "Sewer Reports (Pg. 2)"
            lbl_summary.Text = "Summary Reports (Pg. 3)"

            Pnl_Manholes.Enabled = True
            Pnl_Sewers.Enabled = True
            Pnl_Summary.Enabled = True
        Else
            lbl_Manholes.Text = "Manhole Reports"
            lbl_sewers.Text = "Sewer Reports"
            lbl_summary.Text = "Summary Reports"

            Pnl_Manholes.Enabled = True
            Pnl_Sewers.Enabled = True
            Pnl_Summary.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The parent box gates its three child boxes. Unchecking it clears and disables them. Checking
    ''' it only re-enables them and leaves them unchecked.
    ''' </summary>
    Private Sub chk_Manholes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_Manholes.CheckedChanged

        If Not chk_Manholes.Checked Then
            chk_basinInfo.Checked = False
            chk_MnhlElev.Checked = False
            chk_MnhlHydro.Checked = False

            chk_basinInfo.Enabled = False
            chk_MnhlElev.Enabled = False
            chk_MnhlHydro.Enabled = False

        Else
            chk_basinInfo.Enabled = True
            chk_MnhlElev.Enabled = True
            chk_MnhlHydro.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Same gating as the manhole handler, applied to the three sewer detail boxes.
    ''' </summary>
    Private Sub chk_Sewers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_Sewers.CheckedChanged
        If Not chk_Sewers.Checked Then
            chk_SewerDim.Checked = False
            chk_SewerElev.Checked = False
            chk_SewerFlow.Checked = False

            chk_SewerDim.Enabled = False
            chk_SewerElev.Enabled = False
            chk_SewerFlow.Enabled = False

        Else
            chk_SewerDim.Enabled = True
            chk_SewerElev.Enabled = True
            chk_SewerFlow.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Checks the same boxes as the final-report option but leaves the panels enabled, so the
    ''' defaults can still be edited.
    ''' </summary>
    Private Sub MnuDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuDefaults.Click

        Rdo_RptSngHTML.Checked = True

        chk_Manholes.Checked = True
        chk_basinInfo.Checked = True
        chk_MnhlElev.Checked = True
        chk_MnhlHydro.Checked = True

        chk_Sewers.Checked = True
        chk_SewerDim.Checked = True
        chk_SewerElev.Checked = True
        chk_SewerFlow.Checked = True

        chk_EGL.Checked = True
        chk_HGL.Checked = True
        chk_ExInfo.Checked = True

    End Sub

    ''' <summary>
    ''' Passes when a report is on and at least one of the nine detail boxes is checked, or when
    ''' reporting is off and none is checked. The parent boxes chk_Manholes and chk_Sewers don't
    ''' count.
    ''' </summary>
    Public Function ValidateChecks() As Boolean
        'if report is selected, then validate check boxex
        Dim res As Boolean = False
        'if radio off is unchecked and radio on is checked
        'then it is a valid report?
        res = res Or chk_basinInfo.Checked
        res = res Or chk_MnhlElev.Checked
        res = res Or chk_MnhlHydro.Checked
        res = res Or chk_SewerDim.Checked
        res = res Or chk_SewerElev.Checked
        res = res Or chk_SewerFlow.Checked
        res = res Or chk_HGL.Checked
        res = res Or chk_EGL.Checked
        res = res Or chk_ExInfo.Checked
        ' Truth table: details=True, off=False gives True. Details=False, off=True gives True.
        ' Details=True, off=True gives False. Details=False, off=False gives False.
        res = res Xor Rdo_RptOff.Checked

        ValidateChecks = res
    End Function

    Private Sub btn_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_OK.Click

        ' The dialog stays open on failure, so the caller only sees DialogResult.OK for a valid
        ' selection.
        If ValidateChecks() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MsgBox("No data is scheduled to be included in the report. Either select 'No Report' or select information to be included.")
        End If

    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Function Export() As Boolean()
        'exports the report options
        Dim opts(12) As Boolean

        ' Indices 0 to 12 are fixed and must match Import. Single HTML has no slot; it is implied
        ' when indices 0 and 1 are both False.
        opts(0) = Rdo_RptOff.Checked
        opts(1) = Rdo_RptMultHTML.Checked

        opts(2) = chk_Manholes.Checked
        opts(3) = chk_basinInfo.Checked
        opts(4) = chk_MnhlHydro.Checked
        opts(5) = chk_MnhlElev.Checked

        opts(6) = chk_Sewers.Checked
        opts(7) = chk_SewerDim.Checked
        opts(8) = chk_SewerElev.Checked
        opts(9) = chk_SewerFlow.Checked

        opts(10) = chk_HGL.Checked
        opts(11) = chk_EGL.Checked
        opts(12) = chk_ExInfo.Checked

        Export = opts

    End Function

    ''' <summary>
    ''' Returns False for Nothing, for a length other than 13, or if setting a control throws.
    ''' Otherwise it applies the values and returns True.
    ''' </summary>
    Public Function Import(ByVal model_opts() As Boolean) As Boolean
        'imports  the report options
        Try
            If Not model_opts Is Nothing Then
                If model_opts.Length = 13 Then

                    ' When reporting is off, the remaining values are ignored and the detail boxes
                    ' keep whatever state ManageRadio left them in.
                    If model_opts(0) Then
                        Rdo_RptOff.Checked = True
                        Return True
                    Else
                        If model_opts(1) Then
                            Rdo_RptMultHTML.Checked = True
                        Else
                            Rdo_RptSngHTML.Checked = True
                        End If
                    End If


                    If Not model_opts(2) Then
                        chk_Manholes.Checked = False

                    Else
                        ' The parent is checked before its children so that its handler has
                        ' re-enabled them first. When the parent is unchecked, the stored child
                        ' values are skipped.
                        chk_Manholes.Checked = True

                        chk_basinInfo.Checked = model_opts(3)
                        chk_MnhlHydro.Checked = model_opts(4)
                        chk_MnhlElev.Checked = model_opts(5)

                    End If
                    If Not model_opts(6) Then
                        chk_Sewers.Checked = False

                    Else
                        chk_Sewers.Checked = True

                        chk_SewerDim.Checked = model_opts(7)
                        chk_SewerElev.Checked = model_opts(8)
                        chk_SewerFlow.Checked = model_opts(9)

                    End If

                    chk_HGL.Checked = model_opts(10)
                    chk_EGL.Checked = model_opts(11)
                    chk_ExInfo.Checked = model_opts(12)
                Else
                    Return False
                End If
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces "No Report" with single HTML before disabling that radio button, so the dialog
    ''' can't be left in a state with no report selected.
    ''' </summary>
    Public Sub PerpareForReportOnly()
        'this form is going to be used solely 
        'for generating a report
        If Rdo_RptOff.Checked Then Rdo_RptSngHTML.Checked = True
        Rdo_RptOff.Enabled = False
        btn_OK.Text = "Generate"
    End Sub

End Class
