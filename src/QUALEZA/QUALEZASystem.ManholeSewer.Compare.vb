' Part of the QUALEZASystem partial class that adds comparison and default-assignment logic to its
' nested ManholeSewer line element. valEquals treats the current element as the expected one and
' the target as the found one. It collects a readable "Not Preserved" message for each input field
' that differs, and also for each computed result field unless preModel is True. ApplyDefaults
' pulls the sewer, basin and manhole parameter values from the owning QUALEZASystem container into
' the element, and leaves them unchanged when there is no such container.
Partial Public Class QUALEZASystem
    Inherits TELRORIA.FSASystem

#Region "Elements"
    Partial Public Class ManholeSewer
        Inherits TELRORIA.LineElement

        ''' <summary>
        ''' Returns Nothing when every compared field matches, an array of mismatch messages
        ''' otherwise, or a one-item type-error array when target is not a ManholeSewer; callers
        ''' must handle the Nothing case rather than expect an empty array.
        ''' </summary>
        Public Overrides Function valEquals(ByRef target As TELRORIA.FSAGUIElement, Optional ByVal preModel As Boolean = False) As String()
            ' Messages are queued in the order the checks run, so the returned array lists
            ' mismatches in that same fixed order.
            Dim massTestList As Queue = New Queue
            ' Stays Nothing unless at least one mismatch is found, which is how a full match is
            ' signalled to the caller.
            Dim outList As String() = Nothing
            ' IsAssignableFrom passes only when target's runtime type is ManholeSewer or derives
            ' from it. Any other target fails this test and gets the type message below.
            If GetType(ManholeSewer).IsAssignableFrom(target.GetType) Then
                ' Inside this block a leading dot refers to the target (found value), while Me is
                ' the expected value, which is the order used in every message.
                With CType(target, ManholeSewer)
                    If Not (.Key = Me.Key) Then massTestList.Enqueue("Key Not Preserved, Expected: " & Me.Key.ToString & ". Found: " & .Key.ToString & ".")
                    ' Colors are compared through ToArgb, so only the packed alpha/red/green/blue
                    ' integer counts; for example, Color.Red and Color.FromArgb(255, 255, 0, 0)
                    ' give the same ToArgb value and produce no message.
                    If Not (.Color.ToArgb = Me.Color.ToArgb) Then massTestList.Enqueue("Color.ToArgb Not Preserved, Expected: " & Me.Color.ToArgb.ToString & ". Found: " & .Color.ToArgb.ToString & ".")
                    If Not (.SelectedColor.ToArgb = Me.SelectedColor.ToArgb) Then massTestList.Enqueue("SelectedColor.ToArgb Not Preserved, Expected: " & Me.SelectedColor.ToArgb.ToString & ". Found: " & .SelectedColor.ToArgb.ToString & ".")
                    If Not (.ParentConnectPoint = Me.ParentConnectPoint) Then massTestList.Enqueue("ParentConnectPoint Not Preserved, Expected: " & Me.ParentConnectPoint.ToString & ". Found: " & .ParentConnectPoint.ToString & ".")
                    If Not (.ChildConnectPoint = Me.ChildConnectPoint) Then massTestList.Enqueue("ChildConnectPoint Not Preserved, Expected: " & Me.ChildConnectPoint.ToString & ". Found: " & .ChildConnectPoint.ToString & ".")
                    If Not (.LineWeight = Me.LineWeight) Then massTestList.Enqueue("LineWeight Not Preserved, Expected: " & Me.LineWeight.ToString & ". Found: " & .LineWeight.ToString & ".")
                    ' From here on the message labels differ from the property names (Sewer_Kb is
                    ' reported as Bend_Loss_Coeff), so keep label and property paired when adding
                    ' or renaming checks.
                    If Not (.Sewer_Kb = Me.Sewer_Kb) Then massTestList.Enqueue("Bend_Loss_Coeff Not Preserved, Expected: " & Me.Sewer_Kb.ToString & ". Found: " & .Sewer_Kb.ToString & ".")
                    If Not (.Sewer_CritD = Me.Sewer_CritD) Then massTestList.Enqueue("Critical_Depth Not Preserved, Expected: " & Me.Sewer_CritD.ToString & ". Found: " & .Sewer_CritD.ToString & ".")
                    If Not (.Sewer_CritV = Me.Sewer_CritV) Then massTestList.Enqueue("Critical_Vel Not Preserved, Expected: " & Me.Sewer_CritV.ToString & ". Found: " & .Sewer_CritV.ToString & ".")
                    If Not (.Sewer_Type = Me.Sewer_Type) Then massTestList.Enqueue("Cross_Section_Type Not Preserved, Expected: " & Me.Sewer_Type.ToString & ". Found: " & .Sewer_Type.ToString & ".")
                    If Not (.Sewer_Qtotal = Me.Sewer_Qtotal) Then massTestList.Enqueue("Design_Flow Not Preserved, Expected: " & Me.Sewer_Qtotal.ToString & ". Found: " & .Sewer_Qtotal.ToString & ".")
                    ' Basin_ fields describe the drainage area feeding this element, compared
                    ' alongside the sewer geometry and hydraulic inputs.
                    If Not (.Basin_A = Me.Basin_A) Then massTestList.Enqueue("Drainage_Area Not Preserved, Expected: " & Me.Basin_A.ToString & ". Found: " & .Basin_A.ToString & ".")
                    If Not (.Sewer_ElevType = Me.Sewer_ElevType) Then massTestList.Enqueue("ElevationType Not Preserved, Expected: " & Me.Sewer_ElevType.ToString & ". Found: " & .Sewer_ElevType.ToString & ".")
                    If Not (.Basin_C5 = Me.Basin_C5) Then massTestList.Enqueue("Five_Yr_Coeff Not Preserved, Expected: " & Me.Basin_C5.ToString & ". Found: " & .Basin_C5.ToString & ".")
                    If Not (.Manhole_Zu = Me.Manhole_Zu) Then massTestList.Enqueue("Ground_Elevation Not Preserved, Expected: " & Me.Manhole_Zu.ToString & ". Found: " & .Manhole_Zu.ToString & ".")
                    If Not (.Basin_Lf = Me.Basin_Lf) Then massTestList.Enqueue("Gutter_Length Not Preserved, Expected: " & Me.Basin_Lf.ToString & ". Found: " & .Basin_Lf.ToString & ".")
                    If Not (.Basin_Vf = Me.Basin_Vf) Then massTestList.Enqueue("Gutter_Velocity Not Preserved, Expected: " & Me.Basin_Vf.ToString & ". Found: " & .Basin_Vf.ToString & ".")
                    If Not (.Sewer_Km = Me.Sewer_Km) Then massTestList.Enqueue("Lateral_Loss_Coeff Not Preserved, Expected: " & Me.Sewer_Km.ToString & ". Found: " & .Sewer_Km.ToString & ".")
                    If Not (.Sewer_Ls = Me.Sewer_Ls) Then massTestList.Enqueue("Length Not Preserved, Expected: " & Me.Sewer_Ls.ToString & ". Found: " & .Sewer_Ls.ToString & ".")
                    If Not (.Sewer_Qlocal = Me.Sewer_Qlocal) Then massTestList.Enqueue("Local_Flow_Contrib Not Preserved, Expected: " & Me.Sewer_Qlocal.ToString & ". Found: " & .Sewer_Qlocal.ToString & ".")
                    If Not (.ManholeNumber = Me.ManholeNumber) Then massTestList.Enqueue("ManholeNumber Not Preserved, Expected: " & Me.ManholeNumber.ToString & ". Found: " & .ManholeNumber.ToString & ".")
                    If Not (.Sewer_N = Me.Sewer_N) Then massTestList.Enqueue("Mannings_n Not Preserved, Expected: " & Me.Sewer_N.ToString & ". Found: " & .Sewer_N.ToString & ".")
                    ' VB string equality treats Nothing and an empty string as equal, so a Name
                    ' that is unset on one side and empty on the other adds no message.
                    If Not (.Name = Me.Name) Then massTestList.Enqueue("Name Not Preserved, Expected: " & Me.Name.ToString & ". Found: " & .Name.ToString & ".")
                    If Not (.Notes = Me.Notes) Then massTestList.Enqueue("Notes Not Preserved, Expected: " & Me.Notes.ToString & ". Found: " & .Notes.ToString & ".")
                    If Not (.Basin_Lo = Me.Basin_Lo) Then massTestList.Enqueue("Overland_Length Not Preserved, Expected: " & Me.Basin_Lo.ToString & ". Found: " & .Basin_Lo.ToString & ".")
                    If Not (.Basin_So = Me.Basin_So) Then massTestList.Enqueue("Overland_Slope Not Preserved, Expected: " & Me.Basin_So.ToString & ". Found: " & .Basin_So.ToString & ".")
                    ' Print and Save are compared like any other field, so a change in either flag
                    ' alone makes the elements unequal.
                    If Not (.Print = Me.Print) Then massTestList.Enqueue("Print Not Preserved, Expected: " & Me.Print.ToString & ". Found: " & .Print.ToString & ".")
                    If Not (.Sewer_Rise = Me.Sewer_Rise) Then massTestList.Enqueue("Rise Not Preserved, Expected: " & Me.Sewer_Rise.ToString & ". Found: " & .Sewer_Rise.ToString & ".")
                    If Not (.Basin_C = Me.Basin_C) Then massTestList.Enqueue("Runoff_Coeff Not Preserved, Expected: " & Me.Basin_C.ToString & ". Found: " & .Basin_C.ToString & ".")
                    If Not (.Save = Me.Save) Then massTestList.Enqueue("Save Not Preserved, Expected: " & Me.Save.ToString & ". Found: " & .Save.ToString & ".")
                    If Not (.SewerNumber = Me.SewerNumber) Then massTestList.Enqueue("SewerNumber Not Preserved, Expected: " & Me.SewerNumber.ToString & ". Found: " & .SewerNumber.ToString & ".")
                    If Not (.Sewer_Ss = Me.Sewer_Ss) Then massTestList.Enqueue("Slope Not Preserved, Expected: " & Me.Sewer_Ss.ToString & ". Found: " & .Sewer_Ss.ToString & ".")
                    If Not (.Sewer_Span = Me.Sewer_Span) Then massTestList.Enqueue("Span Not Preserved, Expected: " & Me.Sewer_Span.ToString & ". Found: " & .Sewer_Span.ToString & ".")
                    If Not (.Sewer_Zu = Me.Sewer_Zu) Then massTestList.Enqueue("Upstream_Elev Not Preserved, Expected: " & Me.Sewer_Zu.ToString & ". Found: " & .Sewer_Zu.ToString & ".")
                    ' This repeats the Sewer_ElevType test under the Uses_Invert label, so one
                    ' difference in that field adds two messages.
                    If Not (.Sewer_ElevType = Me.Sewer_ElevType) Then massTestList.Enqueue("Uses_Invert Not Preserved, Expected: " & Me.Sewer_ElevType.ToString & ". Found: " & .Sewer_ElevType.ToString & ".")
                    If preModel = False Then 'If it's a comparison to blank model output there are set defaults that won't match
                        ' Every check in this block covers a value that results from a model run
                        ' (times, intensities, heads, elevations, depths, velocities, computed
                        ' flows), which is why preModel = True skips the whole block.
                        If Not (.Basin_To = Me.Basin_To) Then massTestList.Enqueue("Basin_OFlow_Time Not Preserved, Expected: " & Me.Basin_To.ToString & ". Found: " & .Basin_To.ToString & ".")
                        If Not (.Basin_I = Me.Basin_I) Then massTestList.Enqueue("Basin_Rain_intensity Not Preserved, Expected: " & Me.Basin_I.ToString & ". Found: " & .Basin_I.ToString & ".")
                        If Not (.Basin_Tc = Me.Basin_Tc) Then massTestList.Enqueue("Basin_Tc Not Preserved, Expected: " & Me.Basin_Tc.ToString & ". Found: " & .Basin_Tc.ToString & ".")
                        If Not (.Sewer_Hb = Me.Sewer_Hb) Then massTestList.Enqueue("Bend_Loss_Head Not Preserved, Expected: " & Me.Sewer_Hb.ToString & ". Found: " & .Sewer_Hb.ToString & ".")
                        If Not (.Manhole_Tc = Me.Manhole_Tc) Then massTestList.Enqueue("Manhole Tc Not Preserved, Expected: " & Me.Manhole_Tc.ToString & ". Found: " & .Manhole_Tc.ToString & ".")
                        If Not (.Sewer_Zd = Me.Sewer_Zd) Then massTestList.Enqueue("Downstream_Elev Not Preserved, Expected: " & Me.Sewer_Zd.ToString & ". Found: " & .Sewer_Zd.ToString & ".")
                        If Not (.Sewer_ED = Me.Sewer_ED) Then massTestList.Enqueue("Downstream_Energy_Elev Not Preserved, Expected: " & Me.Sewer_ED.ToString & ". Found: " & .Sewer_ED.ToString & ".")
                        If Not (.Sewer_WD = Me.Sewer_WD) Then massTestList.Enqueue("Downstream_Water_Elevation Not Preserved, Expected: " & Me.Sewer_WD.ToString & ". Found: " & .Sewer_WD.ToString & ".")
                        If Not (.Sewer_PressV = Me.Sewer_PressV) Then massTestList.Enqueue("Flowing_Full_Vel Not Preserved, Expected: " & Me.Sewer_PressV.ToString & ". Found: " & .Sewer_PressV.ToString & ".")
                        If Not (.Sewer_NormFr = Me.Sewer_NormFr) Then massTestList.Enqueue("Froude_Number Not Preserved, Expected: " & Me.Sewer_NormFr.ToString & ". Found: " & .Sewer_NormFr.ToString & ".")
                        If Not (.Sewer_Luw = Me.Sewer_Luw) Then massTestList.Enqueue("Length_Under_Water Not Preserved, Expected: " & Me.Sewer_Luw.ToString & ". Found: " & .Sewer_Luw.ToString & ".")
                        If Not (.Sewer_Hm = Me.Sewer_Hm) Then massTestList.Enqueue("Manhole_Loss_Head Not Preserved, Expected: " & Me.Sewer_Hm.ToString & ". Found: " & .Sewer_Hm.ToString & ".")
                        If Not (.Manhole_I = Me.Manhole_I) Then massTestList.Enqueue("Manhole_Rain_Intensity Not Preserved, Expected: " & Me.Manhole_I.ToString & ". Found: " & .Manhole_I.ToString & ".")
                        ' Manhole_Tc is also checked at the Manhole Tc and Rainfall_Duration
                        ' entries, so one difference in it yields three messages in total.
                        If Not (.Manhole_Tc = Me.Manhole_Tc) Then massTestList.Enqueue("Manhole_Tc Not Preserved, Expected: " & Me.Manhole_Tc.ToString & ". Found: " & .Manhole_Tc.ToString & ".")

                        ' The Sewer_Calc_ values are the computed flows, reported under Model
                        ' labels so they stay distinct from the Design_Flow and Local_Flow_Contrib
                        ' inputs checked above.
                        If Not (.Sewer_Calc_Qtotal = Me.Sewer_Calc_Qtotal) Then massTestList.Enqueue("ModelKnownFlow Not Preserved, Expected: " & Me.Sewer_Calc_Qtotal.ToString & ". Found: " & .Sewer_Calc_Qtotal.ToString & ".")
                        If Not (.Sewer_Calc_Qlocal = Me.Sewer_Calc_Qlocal) Then massTestList.Enqueue("ModelLocalFlow Not Preserved, Expected: " & Me.Sewer_Calc_Qlocal.ToString & ". Found: " & .Sewer_Calc_Qlocal.ToString & ".")
                        If Not (.Sewer_NormD = Me.Sewer_NormD) Then massTestList.Enqueue("Normal_Depth Not Preserved, Expected: " & Me.Sewer_NormD.ToString & ". Found: " & .Sewer_NormD.ToString & ".")
                        If Not (.Sewer_NormV = Me.Sewer_NormV) Then massTestList.Enqueue("Normal_Vel Not Preserved, Expected: " & Me.Sewer_NormV.ToString & ". Found: " & .Sewer_NormV.ToString & ".")
                        If Not (.Manhole_Tc = Me.Manhole_Tc) Then massTestList.Enqueue("Rainfall_Duration Not Preserved, Expected: " & Me.Manhole_Tc.ToString & ". Found: " & .Manhole_Tc.ToString & ".")
                        If Not (.Sewer_Hf = Me.Sewer_Hf) Then massTestList.Enqueue("Sewer_Friction Not Preserved, Expected: " & Me.Sewer_Hf.ToString & ". Found: " & .Sewer_Hf.ToString & ".")
                        If Not (.Sewer_UsedH = Me.Sewer_UsedH) Then massTestList.Enqueue("Suggested_Dia Not Preserved, Expected: " & Me.Sewer_UsedH.ToString & ". Found: " & .Sewer_UsedH.ToString & ".")
                        If Not (.Basin_Tf = Me.Basin_Tf) Then massTestList.Enqueue("Travel_Time Not Preserved, Expected: " & Me.Basin_Tf.ToString & ". Found: " & .Basin_Tf.ToString & ".")
                        If Not (.Sewer_EU = Me.Sewer_EU) Then massTestList.Enqueue("Upstream_Energy_Elev Not Preserved, Expected: " & Me.Sewer_EU.ToString & ". Found: " & .Sewer_EU.ToString & ".")
                        If Not (.Sewer_WU = Me.Sewer_WU) Then massTestList.Enqueue("Upstream_Water_Elevation Not Preserved, Expected: " & Me.Sewer_WU.ToString & ". Found: " & .Sewer_WU.ToString & ".")
                    End If
                    ' The queue is drained into a fixed array; with three mismatches, for example,
                    ' outList is sized to indices 0 through 2 and each Dequeue fills the next slot
                    ' in the original order.
                    If massTestList.Count > 0 Then
                        ReDim outList(massTestList.Count - 1)
                        For i As Integer = 0 To outList.Length - 1
                            outList(i) = massTestList.Dequeue.ToString
                        Next
                    End If
                    ' Returning inside the With block means the type-error lines below run only
                    ' when the type test failed.
                    Return outList
                End With
            End If
            ' A single-message array is returned, so callers cannot tell a type mismatch from a
            ' one-field mismatch by count alone, only by the text.
            outList = {"Target is not of the correct type"}
            Return outList
        End Function
        ''' <summary>
        ''' Loads the element's sewer, basin and manhole settings from the container that holds it;
        ''' the element must already be placed in a container for this to have any effect.
        ''' </summary>
        Public Overrides Sub ApplyDefaults()
            ' An element not yet in a container skips all assignments and keeps whatever sewer,
            ' basin and manhole values it already had.
            If Me.Container IsNot Nothing Then
                ' The container passes only when its runtime type is QUALEZASystem or derives from
                ' it. Any other container is skipped, and the current values stay.
                If GetType(QUALEZASystem).IsAssignableFrom(Me.Container.GetType) Then

                    ' The three groups are assigned together from the same container, so sewer,
                    ' basin and manhole settings always come from one source.
                    Me.sewer = CType(Me.Container, QUALEZASystem).sewerParam
                    Me.basin = CType(Me.Container, QUALEZASystem).basinParam
                    Me.manhole = CType(Me.Container, QUALEZASystem).manholeParam
                End If
            End If
        End Sub
    End Class
#End Region

End Class
