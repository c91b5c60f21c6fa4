''' <summary>
''' Dialog that creates a profile, or edits the one passed to loadData, and closes with OK only when
''' validateProfile passes.
''' </summary>
Public Class dlgNewProfile

#Region " Module Level Vars "
    Private profile As QUALEZA.QUALEZASystem.Profile
    Private mSystem As QUALEZA.QUALEZASystem
    Private initStart As String
    Private initEnd As String
#End Region

#Region " Public Method "
    ''' <summary>
    ''' Loads the system and profile data
    ''' </summary>
    ''' <param name="system">Current QUALEZA system</param>
    ''' <param name="profile">Existing profile to edit or nothing for new profile</param>
    ''' <remarks></remarks>
    Public Sub loadData(ByRef system As QUALEZA.QUALEZASystem, ByRef profile As QUALEZA.QUALEZASystem.Profile)
        mSystem = system
        Me.profile = profile

        'Add every node or link to the list box control
        Dim elem As TELRORIA.FSAGUIElement
        ' Both lists hold the same element objects, so a selection can be compared by reference
        ' against the other list.
        For Each elem In mSystem.Elements.Values
            lstStartElement.Items.Add(elem)
            lstEndElement.Items.Add(elem)
        Next

        'If we are editing an existing profile set initial data
        If Not Me.profile Is Nothing Then
            Me.Text = "Edit Profile"
            If Not Me.profile.get_start Is Nothing Then
                ' Setting the start fires lstStartElement_SelectedIndexChanged, which rebuilds the
                ' end list, so the start must be selected before the end.
                lstStartElement.SelectedItem = Me.profile.get_start
                initStart = Me.profile.get_start.Key
            End If
            If Not Me.profile.get_end Is Nothing Then
                lstEndElement.SelectedItem = Me.profile.get_end
                initEnd = Me.profile.get_end.Key
            End If
            txtProfileName.Text = Me.profile.Name
        End If
    End Sub
#End Region

#Region " Private/Other Methods "

    ''' <summary>
    ''' Make sure the profile is valid, i.e. a unique name, all elements set and in the same branch
    ''' </summary>
    ''' <returns>True if valid false otherwise</returns>
    ''' <remarks></remarks>
    Private Function validateProfile() As Boolean
        Try
            ' Only an empty name is rejected here. A name of spaces passes this check.
            If txtProfileName.Text.Length < 1 Then
                MsgBox("Profiles must have a unique name!", MsgBoxStyle.OkOnly, "Invalid Profile")
                Return False
            End If

            'Check that all elements have been defined for the profile
            If (lstStartElement.SelectedItem Is Nothing) Or (lstEndElement.SelectedItem Is Nothing) Then
                MsgBox("Start and End elements must be specified!", MsgBoxStyle.OkOnly, "Invalid Profile")
                Return False
            End If
            'Convenience objects to make the code shorter, more readable, and run slightly faster
            Dim start As String = CType(lstStartElement.SelectedItem, TELRORIA.FSAGUIElement).Key
            Dim endx As String = CType(lstEndElement.SelectedItem, TELRORIA.FSAGUIElement).Key

            'If the profile doesn't exist it must be created and added to the system's data
            If profile Is Nothing Then
                Dim tmp As QUALEZA.QUALEZASystem.Profile
                ' ensure non-duplicate profile names
                For Each tmp In mSystem.Profile_Data.Values
                    ' Names are compared upper-cased and trimmed, so " Main " matches "MAIN".
                    If tmp.Name.ToUpper.Trim = txtProfileName.Text.ToUpper.Trim Then
                        MsgBox("A profile with the name '" & txtProfileName.Text & "' already exists! Select a different name.", MsgBoxStyle.OkOnly, "Invalid Profile")
                        Return False
                    End If
                Next
                tmp = New QUALEZA.QUALEZASystem.Profile(txtProfileName.Text)
                If Not tmp.initialize(start, endx, mSystem) Then
                    MsgBox("Could not create profile! Check to make sure the name is unique and the start and end elements are in the same branch.", MsgBoxStyle.OkOnly, "Invalid Profile")
                    Return False
                Else
                    ' The trial profile only tests the ends. updateProfile builds and adds the
                    ' profile that is kept.
                    mSystem.Profile_Data.remove(tmp)
                End If
            Else 'If the profile already exists the data just need to be modified
                ' The name is written to the edited profile by updateProfile, once OK is accepted.
                Dim tmp As QUALEZA.QUALEZASystem.Profile
                ' ensure non-duplicate profile names
                For Each tmp In mSystem.Profile_Data.Values
                    ' if the profile being tested is NOT the profile
                    '  that we are editing and its name matches the name
                    '  of the entered profile...
                    If tmp IsNot profile AndAlso tmp.Name.ToUpper.Trim = txtProfileName.Text.ToUpper.Trim Then
                        ' ... notify user and return false
                        MsgBox("A profile with the name '" & txtProfileName.Text & "' already exists! Select a different name.", MsgBoxStyle.OkOnly, "Invalid Profile")
                        Return False
                    End If
                Next

                ' This changes the edited profile's ends during validation, before OK is accepted;
                ' Cancel undoes it by re-initializing with the ends saved in loadData.
                If Not profile.initialize(start, endx, mSystem) Then
                    MsgBox("Could not edit profile! Check to make sure the name is unique and the start and end elements are in the same branch.", MsgBoxStyle.OkOnly, "Invalid Profile")
                    Return False
                End If
            End If

        Catch ex As Exception
            ' Any error during validation is reported and the profile is treated as invalid.
            MsgBox("Unexpected error: " & ex.Message, MsgBoxStyle.OkOnly, "Invalid Profile")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Expects both lists to have a selection, as they do after OK validation; otherwise reading
    ''' Key fails.
    ''' </summary>
    Public Function updateProfile() As QUALEZA.QUALEZASystem.Profile

        Dim start As String = CType(lstStartElement.SelectedItem, TELRORIA.FSAGUIElement).Key
        Dim endx As String = CType(lstEndElement.SelectedItem, TELRORIA.FSAGUIElement).Key

        If profile Is Nothing Then
            profile = New QUALEZA.QUALEZASystem.Profile(txtProfileName.Text)
            profile.initialize(start, endx, mSystem)
            mSystem.Profile_Data.add(profile)
        Else
            profile.Name = txtProfileName.Text
            profile.initialize(start, endx, mSystem)
        End If

        Return profile
    End Function
#End Region

#Region " Event Handlers "
    ''' <summary>
    ''' When the OK button is clicked check that the profile is valid.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If validateProfile() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Cancel creating a profile if the cancel button is clicked
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        If Not profile Is Nothing Then
            ' initStart or initEnd is Nothing if the edited profile had no start or end.
            profile.initialize(initStart, initEnd, mSystem)
        End If
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Re-creates the EndElement selection list and removes the starting element from the list
    ''' </summary>
    Private Sub lstStartElement_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstStartElement.SelectedIndexChanged
        ' Clearing the items drops the end selection, so it is saved here and restored only if it
        ' is still listed.
        Dim init As Object = lstEndElement.SelectedItem
        lstEndElement.Items.Clear()
        Dim elem As Object
        For Each elem In mSystem.Elements.Values
            lstEndElement.Items.Add(elem)
        Next

        Dim i As Integer = 0
        While i < lstEndElement.Items.Count
            If Not lstEndElement.Items(i) Is lstStartElement.SelectedItem Then
                i = i + 1
            Else
                ' i is not advanced after a removal, so the item that moves into slot i is checked
                ' too.
                lstEndElement.Items.RemoveAt(i)
            End If
        End While

        If init IsNot Nothing AndAlso lstEndElement.Items.Contains(init) Then
            lstEndElement.SelectedItem = init
        End If
    End Sub
#End Region

End Class
