Imports TELRORIA

''' <summary>
''' Form responsible for validating elements in the system.
''' </summary>
Public Class Dynamic_Validator

    ''' <summary>
    ''' Reference to the system we're validating
    ''' </summary>
    Private m_system As QUALEZASystem


    ''' <summary>
    ''' Shows the form for the current system.
    ''' </summary>
    Public Overloads Sub Show(ByRef current_system As QUALEZASystem)

        ' grab a reference to the system we'll render
        m_system = current_system

        ' update our validator
        update_validation()

        ' determine whether we're always on top
        Me.TopMost = chk_Always_up.Checked

        ' make the form visible
        Me.Show()

        ' determine whether we should start auto updating
        If chk_autoupdate.Checked Then
            ' The list is already filled by update_validation above, so the first tick, 1000 ms
            ' later, only brings in changes.
            Update_rate.Start()
        End If
    End Sub

    ''' <summary>
    ''' Takes care of updating the list.
    ''' 
    ''' In order to address the flickering problem we ran into, 
    ''' we first generate the list of errors regardless for the current
    ''' system state.
    ''' 
    ''' We then generate a list for the things that are no longer OK, 
    ''' and then we go ahead and update the list if there are changes.
    ''' 
    ''' </summary>
    Private Sub update_validation()

        ' the current MS/CS errors
        Dim current_si_errors As TELRORIA.Validator.ValidationError()


        ' remember what item was selected
        Dim srcItemSel As TELRORIA.Validator.ValidationError

        ' remember what was selected before we do our thing
        If Error_Msgs.SelectedItem Is Nothing Then
            ' With no selection there is nothing to restore after the refresh.
            srcItemSel = Nothing
        Else
            srcItemSel = CType(Error_Msgs.SelectedItem, TELRORIA.Validator.ValidationError)
        End If


        ' pause updates
        Error_Msgs.SuspendLayout()

        ' the items we should add
        Dim theoretical_add_errors As New List(Of TELRORIA.Validator.ValidationError)

        ' start by adding all the general errors
        current_si_errors = m_system.Validate(chk_reduce_output.Checked)

        ' loop and add
        If current_si_errors IsNot Nothing Then
            For Each ve As TELRORIA.Validator.ValidationError In current_si_errors
                ' Validate may return Nothing, which is treated as no errors. System-level errors
                ' go in before element errors, so new entries are appended in that order.
                theoretical_add_errors.Add(ve)
            Next
        End If


        ' grab all the MS/CS errors, taking the reduce output
        ' option into account
        For Each element As TELRORIA.FSAGUIElement In m_system.Elements.Values()

            ' don't bother with stuff that isn't selected AND
            ' is supposed to be significant to us
            If (element.Selected Or chk_only_sel.Checked = False) AndAlso TypeOf element Is QUALEZASystem.ManholeSewer Then

                ' make the current element into an MS
                Dim ms_elem As QUALEZASystem.ManholeSewer
                ' Only elements that passed the type check above reach this cast.
                ms_elem = CType(element, QUALEZASystem.ManholeSewer)

                ' mormalize the output
                current_si_errors = QUALEZASystem.ManholeSewer.Validate(ms_elem, Me.chk_reduce_output.Checked)

                ' if there are errors, add them
                If current_si_errors IsNot Nothing Then
                    For Each ve As TELRORIA.Validator.ValidationError In current_si_errors
                        theoretical_add_errors.Add(ve)
                    Next
                End If

            End If
        Next

        ' create a stack so we don't try to remove items while enumerating
        Dim oldListStack As New Stack(Of TELRORIA.Validator.ValidationError)

        ' removal first, since that affects the indexes
        For Each ve As TELRORIA.Validator.ValidationError In Error_Msgs.Items

            ' is this item still valid, if not add to list
            If valContains(CType(theoretical_add_errors, IList), ve) = False Then
                ' Removal waits until this loop ends, because changing Error_Msgs.Items inside its
                ' own For Each would break the enumeration. The stack holds the very objects taken
                ' from the list, so Remove can find each one.
                oldListStack.Push(ve)
            End If

        Next

        ' pop off the stack and eliminate each item from the list
        While oldListStack.Count > 0

            ' grab the current val error
            Dim ve As TELRORIA.Validator.ValidationError = oldListStack.Pop

            ' remove item from list here
            Error_Msgs.Items.Remove(ve)


        End While

        ' add the general errors and MS/CS errors
        For Each ve As TELRORIA.Validator.ValidationError In theoretical_add_errors

            ' is this item already on the list?
            ' if not, add
            If valContains(Error_Msgs.Items, ve) = False Then

                ' yes then add
                Error_Msgs.Items.Add(ve)
            End If
        Next


        ' with selectedItem, I don't even have to worry
        ' about indices changing

        ' restore selected item
        If srcItemSel IsNot Nothing AndAlso valContains(Error_Msgs.Items, srcItemSel) Then
            ' The selection comes back only if an error with the same text and key is still
            ' listed. Otherwise nothing is reselected here.
            Error_Msgs.SelectedItem = srcItemSel
        End If


        ' restore updates
        Error_Msgs.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Performs a content check on validation errors, 
    ''' looking at the contents of the object.
    ''' </summary>
    Private Function valContains(ByRef sourceCollection As IList, ByRef srcError As TELRORIA.Validator.ValidationError) As Boolean

        ' cycling through all the objects and comparing them
        ' think this is the easiest way of doing this
        For Each ve1 As TELRORIA.Validator.ValidationError In sourceCollection

            ' assume positive at start
            Dim situationIsTheSame As Boolean = True

            ' are these two errors the same?
            If ve1.ToString <> srcError.ToString Then
                ' Two errors match when their text is equal and, only if both carry an element,
                ' their element keys are equal too. If either has no element, the text alone
                ' decides.
                situationIsTheSame = False
            End If

            ' still the same situation?
            If ve1.Element IsNot Nothing AndAlso srcError.Element IsNot Nothing Then


                ' no sense doing this comparison now, 
                ' NOTE: small performance gain
                If situationIsTheSame Then

                    ' compare key
                    situationIsTheSame = ve1.Element.Key = srcError.Element.Key

                End If
            End If


            ' looks like a match
            If situationIsTheSame Then
                ' The first match ends the search, so duplicates in the collection are not
                ' counted.
                Return situationIsTheSame
            End If

        Next

        ' nothing lined up, so its a no
        Return False

    End Function

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click


        ' close the windows
        Me.Close()
    End Sub

    Private Sub Update_rate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Update_rate.Tick

        ' update validation
        update_validation()

    End Sub

    Private Sub chk_Always_up_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_Always_up.CheckedChanged

        ' make the program remain on top
        Me.TopMost = chk_Always_up.Checked
    End Sub

    ''' <summary>
    ''' A manual refresh works whether or not the timer is running.
    ''' </summary>
    Private Sub Btn_Update_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Update.Click

        ' update validation
        update_validation()
    End Sub


    ''' <summary>
    ''' Toggling either way refreshes at once, so switching auto-update off still leaves a current
    ''' list.
    ''' </summary>
    Private Sub chk_autoupdate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_autoupdate.CheckedChanged

        ' make sure you run the validation immediately
        update_validation()

        ' determine whether we should start auto updating
        If chk_autoupdate.Checked Then
            ' Each tick reruns the full validation of the system and every eligible element, once
            ' per 1000 ms.
            Update_rate.Start()
        Else
            Update_rate.Stop()
        End If
    End Sub
End Class
