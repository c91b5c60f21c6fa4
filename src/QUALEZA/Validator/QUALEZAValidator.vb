' Checks a QUALEZA system and returns its messages in a fixed order: system-level messages, an
' outfall check for a sewer numbered 0, errors from the manhole-sewer elements, all their
' warnings, and a closing Info notice. Element errors and warnings are first gathered into
' separate arrays so that errors come before warnings and reduce_output can fold many errors into
' one summary. check_and_display then turns any such array into one message box and reports
' whether it holds no Error entries.
Imports TELRORIA
Imports QUALEZA.UDSMathStructures
Imports Serial_Collections.Collections


Namespace Validator
''' <summary>
''' Validator for QUALEZA systems. It collects system-level messages, the outfall check, and
''' per-manhole errors and warnings, then ends with a completion notice.
''' </summary>
Public Class QUALEZAValidator
    Inherits TELRORIA.Validator

    ''' <summary>
    ''' Passed to the system and element Validate calls; when True, more than 15 collected element
    ''' errors are replaced by one summary line.
    ''' </summary>
    Public reduce_output As Boolean = True


    ''' <summary>
    ''' True when the given type is QUALEZASystem or derives from it. A Nothing type gives
    ''' False.
    ''' </summary>
    Public Overrides Function CanValidate(ByVal ObjectGraphType As System.Type) As Boolean
        Dim out As Boolean
        ' The instance is built only to read its type.
        Dim test As New QUALEZA.QUALEZASystem

        If ObjectGraphType IsNot Nothing Then
            If test.GetType.IsAssignableFrom(ObjectGraphType) Then
                Return True
            Else
                Return False
            End If
        End If

        Return out
    End Function

    Public Overrides Function Validate(ByVal ObjectGraph As FSASystem) As ValidationError()

        Try
            ' There is no Option Strict in this file, so the assignment is a run-time conversion;
            ' a system of another type throws inside the Try and ends up as the message in the
            ' Catch block.
            Dim S As QUALEZASystem = ObjectGraph
            Dim ErrorString As String
            Dim system_errors As ValidationError()
            Dim e As FSAGUIElement
            Dim ME_count As Integer = 0

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Initialize our Validation errors
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            InitalizeValidationErrorArray()
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Check that we have a system outfall
            ' "No System Outfall"
            ' Get the root of the node
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            system_errors = S.Validate(reduce_output)
            If system_errors IsNot Nothing Then
                For i As Integer = 0 To system_errors.Length - 1
                    AddValidationError(system_errors(i))
                Next
            End If

            ' An outfall is an element found by sewer number 0. When none exists, an Error entry
            ' is added, except on the path where the prompt below is answered Yes.
            If S.find_element(QUALEZASystem.ElementTypes.Sewer, 0) Is Nothing Then
                If ME_count = 1 Then
                    Dim result As Microsoft.VisualBasic.MsgBoxResult
                    result = MsgBox("No System Outfall found. NeoQUALEZA requires that the sewer number of the root node is 0. Do you want QualeZa 2009 to modify your system to make it valid?",
                                    MsgBoxStyle.YesNo, "No System Outfall")

                    If result = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                        For Each e In S.Elements.Values
                            ' Yes gives sewer number 0 to the first element without a parent, in
                            ' collection order, after casting it to ManholeSewer; only that one
                            ' element changes.
                            If CType(e, IFSAGUIChild).Parent Is Nothing Then
                                CType(e, QUALEZASystem.ManholeSewer).SewerNumber = 0
                                Exit For
                            End If
                        Next

                    Else 'result = no


                        ErrorString = "No System Outfall!"
                        AddValidationError(ErrorString, ValidationError.PriorityLevels.Error)

                    End If

                Else
                    ErrorString = "No System Outfall!"
                    AddValidationError(ErrorString, ValidationError.PriorityLevels.Error)

                End If
            End If

            ''''''''''''''''''''''''''''''''''
            'Gather Validations Errors from all sub elements
            '----------------------------------

            'Get validation error for each of our ManholeSewers

            Dim errors As ValidationError()
            Dim mes_with_errors(), mes_with_warnings() As ValidationError
            Dim me_error_index As Integer
            Dim num_mes_with_errors, num_mes_with_errors_O As Integer

            mes_with_errors = Nothing
            mes_with_warnings = Nothing
            num_mes_with_errors = 0
            num_mes_with_errors_O = 0
            For Each e In S.Elements.Values

                ' Only elements whose type is ManholeSewer, or derives from it, are checked here.
                If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(e.GetType) Then
                    errors = QUALEZASystem.ManholeSewer.Validate(e, reduce_output)

                    If errors IsNot Nothing Then
                        If errors.Length > 0 Then
                            If mes_with_errors Is Nothing Then
                                ' Length of the error array before this element's entries.
                                ' Comparing it afterwards tells whether this element added at
                                ' least one Error, and only then is num_mes_with_errors raised.
                                num_mes_with_errors_O = 0
                            Else
                                num_mes_with_errors_O = mes_with_errors.Length
                            End If
                            For me_error_index = 0 To errors.Length - 1
                                ' Entries from an element with any priority other than Error or
                                ' Warning are dropped here.
                                If errors(me_error_index).Priority = ValidationError.PriorityLevels.Error Then
                                    If mes_with_errors Is Nothing Then
                                        ReDim mes_with_errors(0)
                                    Else
                                        ' Each entry grows its array by exactly one slot; ReDim
                                        ' Preserve copies the existing items each time.
                                        ReDim Preserve mes_with_errors(mes_with_errors.Length)
                                    End If
                                    mes_with_errors(mes_with_errors.Length - 1) = errors(me_error_index)

                                ElseIf errors(me_error_index).Priority = ValidationError.PriorityLevels.Warning Then
                                    If mes_with_warnings Is Nothing Then
                                        ReDim mes_with_warnings(0)
                                    Else
                                        ReDim Preserve mes_with_warnings(mes_with_warnings.Length)
                                    End If
                                    mes_with_warnings(mes_with_warnings.Length - 1) = errors(me_error_index)

                                End If

                            Next

                        End If

                        If mes_with_errors IsNot Nothing Then
                            If num_mes_with_errors_O <> mes_with_errors.Length Then num_mes_with_errors += 1

                        End If
                    End If
                End If

            Next

            If mes_with_errors IsNot Nothing Then
                ' Reduction counts Error entries but reports elements. With reduce_output True, 16
                ' errors from 3 elements give the single line '3 elements have validation errors
                ' or warnings!', while 15 or fewer errors are listed one by one.
                If mes_with_errors.Length > 15 And reduce_output Then
                    ErrorString = num_mes_with_errors.ToString & " elements have validation errors or warnings!"

                    AddValidationError(ErrorString, ValidationError.PriorityLevels.Error)
                Else
                    For i As Integer = 0 To mes_with_errors.Length - 1
                        AddValidationError(mes_with_errors(i))
                    Next
                End If
            End If


            'Add all warnings in last in the list
            If mes_with_warnings IsNot Nothing Then
                ' Warnings are never folded into a summary, whatever their number.
                For i As Integer = 0 To mes_with_warnings.Length - 1
                    AddValidationError(mes_with_warnings(i))
                Next
            End If


            ErrorString = " Validation Complete! "
            AddValidationError(ErrorString, ValidationError.PriorityLevels.Info)

            Return ValidationErrorArray

        Catch ex As Exception
            ' The failing member's name comes from TargetSite, and the notice is added with Info
            ' priority, so check_and_display does not count it as an error; entries added before
            ' the exception stay in the returned array.
            Dim msg As String
            msg = "Unexpected Error Condition! Validation Failed due to "
            msg += ex.Message + " in " + ex.TargetSite.Name + ". Please contact technical support."
            AddValidationError(msg, ValidationError.PriorityLevels.Info)

            Return ValidationErrorArray

        End Try

    End Function


    ''' <summary>
    ''' Returns True only when no entry has Error priority, and returns True without any message box
    ''' when error_array is Nothing. With only_error set, only Error entries are listed, yet the
    ''' return value still reflects every entry.
    ''' </summary>
    Public Shared Function check_and_display(ByRef error_array As ValidationError(), Optional ByVal only_error As Boolean = False) As Boolean
        Dim out As Boolean = True
        Dim entry_ok As Boolean = True
        If error_array IsNot Nothing Then


            Dim ST As New System.Text.StringBuilder
            Dim SW As New System.IO.StringWriter(ST)


            Dim VE As ValidationError
            Dim result_string As String = ""

            SW.WriteLine("Validation Results: ")
            SW.WriteLine()

            For Each VE In error_array
                If VE.Priority = ValidationError.PriorityLevels.Error Then
                    entry_ok = False
                Else
                    entry_ok = True
                End If

                out = out And entry_ok

                If only_error Then
                    If Not entry_ok Then
                        SW.WriteLine(VE.ToString)
                    End If
                Else
                    SW.WriteLine(VE.ToString)
                End If


            Next


            ' The heading lines are written first, so the box appears for any array that is not
            ' Nothing, even an empty one.
            If ST.ToString.Length > 0 Then MsgBox(ST.ToString, , "Validation Results")

        End If

        Return out
    End Function

End Class

End Namespace
