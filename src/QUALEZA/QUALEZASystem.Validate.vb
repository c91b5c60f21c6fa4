' Checks a QUALEZASystem's settings and its network of manhole and sewer elements, and returns the
' findings as an array of ValidationError entries. The one Validate method runs its checks in a
' fixed order. It starts with name and description lengths, then the rainfall method with either
' its formula coefficients or its intensity table. Next come the design limits for runoff,
' overland length, sewer size, velocity, cover and trench, followed by manhole and sewer counts
' with scans for duplicate numbers. Last, it walks from each root element to find elements that no
' tree covers. Info headers split the output into sections, so the order in which entries are
' appended is part of the result. The duplicate scans briefly set the is_busy flag on elements,
' which is shared state on those objects.
Imports System.Math
Imports System.io
Imports TELRORIA
Imports TELRORIA.Validator
Imports System.Runtime.Serialization.Formatters.Binary
Imports TELRORIA.Constants
Imports TELRORIA.FSASystem_Object
Imports Serial_Collections
Imports TELRORIA.MODSETTERS
Imports SerialObjectsVB
Imports TELRORIA.elementobserver
Imports QUALEZA.UDSMathStructures
Imports System.Security.Cryptography
Imports TELRORIA.nodeslinkedlist
Imports SerializationVB
Imports TELRORIA.LoadingUtilities
Imports SerializationTest
Partial Public Class QUALEZASystem
    Inherits TELRORIA.FSASystem

    ''' <summary>
    ''' outvals is the result array. It is grown by one slot with ReDim Preserve
    ''' for every message, and err_count always holds the index of the next free slot. Info marks
    ''' section headers and plain information; Error marks values that break
    ''' a limit, Warning marks values that are only unusual.
    ''' </summary>
    Public Function Validate(Optional ByVal reduce_output As Boolean = True) As ValidationError()
        ' outvals starts as Nothing and is sized to one slot before the header is stored, so the
        ' returned array is never Nothing and always begins with the "System Info:" entry, even
        ' when every check passes.
        Dim outvals() As ValidationError = Nothing
        Dim err_count As Integer = 0
        Dim st As String
        ReDim Preserve outvals(err_count)
        st = "System Info:"
        outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Info)

        err_count = err_count + 1
        ' Both length checks only warn, so an over-long name or description never adds an Error,
        ' and each check that trips adds exactly one entry.
        If Name.Length > 60 Then
            st = "Name is longer than 60 characters. Names longer than 60 characters will be truncated."
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
            err_count = err_count + 1
        End If
        If Description.Length > 60 Then
            st = "Description is longer than 60 characters. Descriptions longer than 60 characters will be truncated."
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
            err_count = err_count + 1
        End If


        Dim it As Integer = CInt((Me.IType))
        ' Any IType other than Table or Formula yields an Error followed by an Info line that
        ' shows the value. A recognised type yields only the Info line, so either way exactly one
        ' "Rainfall Type" line is written.
        If Not (Me.IType = IntensityMethod.Table) And Not (Me.IType = IntensityMethod.Formula) Then
            st = "Unrecognized Rainfall Type!"

            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1

            st = "  Rainfall Type: "
            st = st & IType.ToString
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
            err_count = err_count + 1
        Else
            st = " Rainfall Type: "
            st = st & IType.ToString
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
            err_count = err_count + 1
        End If

        ' Only positivity is enforced. The listed periods appear in the message, but a value such
        ' as 3 passes without comment, while 0 or -5 gives an Error.
        If retPd.as_integer <= 0 Then
            st = "Rainfall return period must be greater than 0! Expected values are 2, 5, 10, 25, 50, and 100."
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If
        ' Only the Formula method has its coefficients checked. The Else branch runs the intensity
        ' table checks for Table and also for any unrecognised IType already reported above.
        If (Me.IType = IntensityMethod.Formula) Then
            ' Values below 1e-8 count as zero, so 0, negatives and tiny positives such as 5e-9 are
            ' all rejected as not greater than 0.
            If IForm_P1.as_single(0) < 0.00000001 Then
                st = "One hour rainfall depth must be greater than 0!"
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            End If

            'coeff checks

            If IForm_A.as_single < 0.00000001 Then
                st = "Rainfall Coefficent, A, must be greater than 0! Expected value is " & QUALEZA_Constants.rainfallA.ToString
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            ElseIf IForm_A.as_single <> QUALEZA_Constants.rainfallA Then
                st = "Rainfall Coefficent, A, is non standard! Expected value is " & QUALEZA_Constants.rainfallA.ToString
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                err_count = err_count + 1
            End If

            If IForm_B.as_single < 0.00000001 Then
                st = "Rainfall Coefficent, B, must be greater than 0! Expected value is " & QUALEZA_Constants.rainfallB.ToString
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            ElseIf IForm_B.as_single <> QUALEZA_Constants.rainfallB Then
                st = "Rainfall Coefficent, B, is non standard! Expected value is " & QUALEZA_Constants.rainfallB.ToString
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                err_count = err_count + 1
            End If

            If IForm_C.as_single < 0.00000001 Then
                st = "Rainfall Coefficent, C, must be greater than 0! Expected value is " & QUALEZA_Constants.rainfallC.ToString
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            ElseIf IForm_C.as_single <> QUALEZA_Constants.rainfallC Then
                st = "Rainfall Coefficent, C, is non standard! Expected value is " & QUALEZA_Constants.rainfallC.ToString
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                err_count = err_count + 1
            End If

        Else
            ' Intensities of zero or less are reported by this check.
            If ITable_005.as_single <= 0 Then
                st = "Rainfall intensity at 5 minutes must be greater than 0!"
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            End If
            If ITable_010.as_single <= 0 Then
                st = "Rainfall intensity at 10 minutes must be greater than 0!"
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            ElseIf ITable_010.as_single > ITable_005.as_single Then
                st = "Rainfall intensity at 10 minutes is expected to be less than the rainfall intensity at 5 minutes."
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                err_count = err_count + 1
            End If

            If ITable_020.as_single <= 0 Then
                st = "Rainfall intensity at 20 minutes must be greater than 0!"
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            ElseIf ITable_020.as_single > ITable_010.as_single Then
                st = "Rainfall intensity at 20 minutes is expected to be less than the rainfall intensity at 10 minutes."
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                err_count = err_count + 1
            End If

            If ITable_030.as_single <= 0 Then
                st = "Rainfall intensity at 30 minutes must be greater than 0!"
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            ElseIf ITable_030.as_single > ITable_020.as_single Then
                st = "Rainfall intensity at 30 minutes is expected to be less than the rainfall intensity at 20 minutes."
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                err_count = err_count + 1
            End If

            If ITable_040.as_single <= 0 Then
                st = "Rainfall intensity at 40 minutes must be greater than 0!"
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            ElseIf ITable_040.as_single > ITable_030.as_single Then
                st = "Rainfall intensity at 40 minutes is expected to be less than the rainfall intensity at 30 minutes."
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                err_count = err_count + 1
            End If

            If ITable_060.as_single <= 0 Then
                st = "Rainfall intensity at 60 minutes must be greater than 0!"
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            ElseIf ITable_060.as_single > ITable_040.as_single Then
                st = "Rainfall intensity at 60 minutes is expected to be less than the rainfall intensity at 40 minutes."
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                err_count = err_count + 1
            End If

            ' The 120 minute value closes the chain 5, 10, 20, 30, 40, 60, 120. The 5 minute value
            ' has no predecessor, so it is only checked for being above zero.
            If ITable_120.as_single <= 0 Then
                st = "Rainfall intensity at 120 minutes must be greater than 0!"
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            ElseIf ITable_120.as_single > ITable_060.as_single Then
                st = "Rainfall intensity at 120 minutes is expected to be less than the rainfall intensity at 60 minutes."
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Warning)
                err_count = err_count + 1
            End If

        End If


        ' The design limits from here to the trench width share one pattern: is_single decides
        ' whether the value fits the given bounds, and a failure adds an Error, never a Warning.
        ' Bounds in the messages are written with CStr or ToString, so they follow the current
        ' culture's number format.
        If Not Cu.is_single(0, 1) Then
            st = "Minimum Urban runoff coefficient cutoff must be between 0 and 1!"
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If

        ' Both overland lengths use the same upper bound from QUALEZA_Constants.max_length,
        ' converted to single for is_single and printed unconverted in the message.
        If Not Lmax_r.is_single(0, CSng(QUALEZA_Constants.max_length)) Then
            st = "Maximum rural overland length must be between " & CStr(0.0) & " and " & CStr(QUALEZA_Constants.max_length) & "."
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If
        If Not Lmax_u.is_single(0, CSng(QUALEZA_Constants.max_length)) Then
            st = "Maximum urban overland length must be between " & CStr(0.0) & " and " & CStr(QUALEZA_Constants.max_length) & "."
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If
        If Not Dmin.is_single(0, 360) Then
            st = "Minimum sewer size must be between " & CDbl(0).ToString & " and " & CDbl(360).ToString
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If
        If Not Kd.is_single(0, 1) Then
            st = "Maximum depth to size ratio must be between 0 and 1!"
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If

        If Not Vmax.is_single(0, 100) Then
            st = "Maximum flow velocity must be between " & CStr(0.0) & " and " & CStr(100.0)
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If
        If Not Vmin.is_single(0, 100) Then
            st = "Minimum flow velocity must be between " & CStr(0.0) & " and " & CStr(100.0)
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If

        If Not MinBuriedFt.is_single(0, 1056000) Then
            st = "Minimum sewer crown depth must be between " & CStr(0) & " and " & CStr(1056000.0)
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If

        If Not exInfo_Ss.is_single(0, 10000000) Then
            st = "Trench side slope must be between " & CStr(0.0) & " and " & CStr(10000000.0)
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If
        If Not exInfo_Wmin.is_single(0, 360) Then
            st = "Minimum trench excavation width must be between " & CStr(0.0) & " and " & CStr(360.0)
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If

        'CHECK EACH ELEMENT HERE


        st = "Manhole Data: "
        ' Section header. The entries after it, up to "Sewer Data:", concern manhole counts and
        ' numbering.
        ReDim Preserve outvals(err_count)
        outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
        err_count = err_count + 1

        ' The limit is inclusive: a count equal to MaxNumberOfManholes is reported as Info and
        ' only a larger count is an Error. In that case the count appears only in the Error text.
        If Me.Manholes > QUALEZA_Constants.MaxNumberOfManholes Then
            st = " Number of Manholes, "
            st = st & Me.Manholes.ToString
            st = st & ", exceedes maximum of "
            st = st & QUALEZA_Constants.MaxNumberOfManholes.ToString
            st = st & " manholes!"
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        Else
            st = " Number of Manholes: "
            st = st & Me.Manholes.ToString
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
            err_count = err_count + 1
        End If

        Dim element As FSAGUIElement
        Dim other_element As FSAGUIElement
        Dim i As Integer
        'FIRST CHECK ELEMENT NUMBERS
        'CHECK THAT EACH ELEMENT HAS A VALID MANHOLE NUMBER
        For Each element In Me.Elements.Values
            ' is_busy marks the outer element so the inner scan skips it instead of matching it
            ' with itself. The flag must be False on every element when Validate starts, because
            ' an element already busy would be left out of the comparison without any message.
            If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(element.GetType) Then
                CType(element, QUALEZASystem.ManholeSewer).is_busy = True
                i = CType(element, QUALEZASystem.ManholeSewer).ManholeNumber
                For Each other_element In Me.Elements.Values
                    ' AndAlso short-circuits, so the casts to ManholeSewer only run after the type
                    ' test has passed.
                    If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(other_element.GetType) AndAlso Not CType(other_element, QUALEZASystem.ManholeSewer).is_busy AndAlso CType(other_element, QUALEZASystem.ManholeSewer).ManholeNumber = i Then
                        ' The flag is cleared after each outer pass, so every duplicate pair is
                        ' found from both sides. If A and B both use number 7, the pass for A
                        ' reports B and the pass for B reports A, giving two Errors; three
                        ' elements sharing a number give six.
                        st = "Manhole Number " & i.ToString & " (" & CType(other_element, QUALEZASystem.ManholeSewer).Name & ") is a duplicate!"
                        ReDim Preserve outvals(err_count)
                        outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                        err_count = err_count + 1
                    End If
                Next
                ' Clearing the flag restores the state that the next outer pass and the sewer scan
                ' below depend on.
                CType(element, QUALEZASystem.ManholeSewer).is_busy = False
            Else
                'this check should never through, but just in case it does
                st = "Invalid Element: " & element.Name

                ' Elements that are not ManholeSewer are reported here and again in the sewer loop
                ' below, so each such element yields two Invalid Element Errors.
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            End If
        Next
        'CHECK ELEMENT SEWER NUMBERS

        st = "Sewer Data: "
        ReDim Preserve outvals(err_count)
        outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
        err_count = err_count + 1
        ' Same inclusive limit as the manhole count, this time against MaxNumberOfSewers, with the
        ' count shown in the Info line only when it is within the limit.
        If Me.Sewers > QUALEZA_Constants.MaxNumberOfSewers Then
            st = " Number of sewers, "
            st = st & Me.Sewers.ToString
            st = st & ", exceedes maximum of "
            st = st & QUALEZA_Constants.MaxNumberOfSewers.ToString
            st = st & " sewers!"
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        Else
            st = " Number of sewers: "
            st = st & Me.Sewers.ToString
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
            err_count = err_count + 1
        End If

        For Each element In Me.Elements.Values
            If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(element.GetType) Then
                ' Same self-exclusion with is_busy as the manhole scan, now keyed on SewerNumber,
                ' so duplicate sewer numbers are likewise reported once from each side.
                CType(element, QUALEZASystem.ManholeSewer).is_busy = True
                i = CType(element, QUALEZASystem.ManholeSewer).SewerNumber
                For Each other_element In Me.Elements.Values
                    If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(other_element.GetType) AndAlso Not CType(other_element, QUALEZASystem.ManholeSewer).is_busy AndAlso CType(other_element, QUALEZASystem.ManholeSewer).SewerNumber = i Then
                        st = "Sewer Number " & i.ToString & " (" & CType(other_element, QUALEZASystem.ManholeSewer).Name & ") is a duplicate!"
                        ReDim Preserve outvals(err_count)
                        outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                        err_count = err_count + 1
                    End If
                Next
                CType(element, QUALEZASystem.ManholeSewer).is_busy = False
            Else
                'this check should never through, but just in case it does
                st = "Invalid Element: " & element.Name

                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
                err_count = err_count + 1
            End If
        Next

        'DO PROPER CIRCULAR CHECKS
        'FIND ALL ROOT NODES
        Dim root_counter As Integer = 0
        Dim total_tree_total As Integer = 0
        Dim individual_tree_total As Integer = 0
        ' Every element is cast to IFSAGUIChild here, and each root is also cast to ManholeSewer
        ' below. An element lacking either type makes CType raise InvalidCastException instead of
        ' adding an entry.
        For Each element In Me.Elements.Values
            'find all root nodes 
            If CType(element, IFSAGUIChild).Parent Is Nothing Then
                root_counter = root_counter + 1
                ' individual_tree_total is reset before each call and read afterwards. The counter
                ' is handed to count_elements to fill in, and each root's tree size is reported on
                ' its own before being added to the running total.
                individual_tree_total = 0
                count_elements(element, individual_tree_total)
                total_tree_total = total_tree_total + individual_tree_total
                ' Each root produces two Info lines: first its name and sewer number, then its
                ' tree size.
                st = "Found Root Node: " + element.Name + " ( Sewer " + CType(element, ManholeSewer).SewerNumber.ToString + ")"
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
                err_count = err_count + 1
                st = "Size of " + CType(element, ManholeSewer).Name + "'s (Sewer Number " + CType(element, ManholeSewer).SewerNumber.ToString + ") Tree: " + individual_tree_total.ToString
                ReDim Preserve outvals(err_count)
                outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Info)
                err_count = err_count + 1
            End If
        Next
        ' The tree sizes are summed and compared with the number of all elements. Elements on a
        ' loop each have a parent, so none of them is a root, which is why the message points at
        ' loops. For example, 10 elements whose roots' trees hold 8 give "Found: 8 Expected: 10".
        ' A total larger than Elements.Count is reported with the same message.
        If total_tree_total <> Elements.Count Then
            st = "Not all elements are attached to root nodes. Check for loops. Found: " + total_tree_total.ToString + " Expected: " + Elements.Count.ToString
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If

        ' The root count must lie within min_root_nodes and max_root_nodes, both inclusive, and
        ' because of the ElseIf only one of the two Errors can be added. An empty system has zero
        ' roots and so fails whenever min_root_nodes is above 0.
        If root_counter < QUALEZA_Constants.min_root_nodes Then
            st = "Too Few Root Nodes! Nodes Found: " + root_counter.ToString + " Nodes Required: " + QUALEZA_Constants.min_root_nodes.ToString
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        ElseIf root_counter > QUALEZA_Constants.max_root_nodes Then
            st = "Too Many Root Nodes! Nodes Found: " + root_counter.ToString + " Max Nodes: " + QUALEZA_Constants.max_root_nodes.ToString
            ReDim Preserve outvals(err_count)
            outvals(err_count) = New ValidationError(st, TELRORIA.Validator.ValidationError.PriorityLevels.Error)
            err_count = err_count + 1
        End If
        ' The array is exactly sized, with err_count equal to its length, so callers can iterate
        ' it directly without skipping empty slots.
        Return outvals
    End Function
End Class
