' Validates a QUALEZA system and, only if validation passes, writes it as a comma-separated DAT
' text file in one SaveFSASystem call. Lines are written in this order: the name and description,
' the design parameters and the rainfall settings, then a manhole section with two lines per
' manhole element, then a sewer section with one line per manhole that has a sewer number. Each of
' the two sections starts with its own count line. Any exception during writing is shown in a
' message box, and the method then returns False.
Imports System.Windows.Forms
Imports TELRORIA.SWMMIO
Imports TELRORIA.Validator
Imports System.Collections.Generic
Imports TELRORIA
Imports System.IO
Imports QUALEZA.Validator

Namespace SWMMIO

''' <summary>
''' Writes a QUALEZASystem in the comma-separated DAT layout, in this order: two header text lines,
''' a design-parameter line, a rainfall method line and its data line, a manhole section, then a
''' sewer section.
''' </summary>
Public Class QUALEZASaver
    Inherits TELRORIA.SWMMIO.Saver

    Public Overrides ReadOnly Property About() As String
        Get
            Return "A text format Saver for QUALEZA DAT files. The QUALEZA DAT format was originally devised by Alex Sample for the original QUALEZA. Written by Jordan Example with the assistance of Casey Placeholder"
        End Get
    End Property

    ''' <summary>
    ''' Accepts QUALEZASystem or any subclass. Callers should check this first, because
    ''' SaveFSASystem narrows its argument outside its Try block.
    ''' </summary>
    Public Overrides Function CanSaveType(ByVal TargetType As System.Type) As Boolean
        If GetType(QUALEZASystem).IsAssignableFrom(TargetType) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns False when validation is rejected or any write throws. Returns True only after every
    ''' section has been written and both streams closed.
    ''' </summary>
    Public Overrides Function SaveFSASystem(ByVal FileName As String, ByVal TargetSystem As FSASystem) As Boolean
        Dim validator As QUALEZAValidator
        Dim errors() As ValidationError
        Dim target As QUALEZASystem
        Dim entryCount As Integer

        target = TargetSystem
        validator = New QUALEZAValidator
        errors = validator.Validate(target)

        entryCount = 0

        ' Validation runs before the file is opened, so stopping here leaves an existing file
        ' unchanged. A Nothing result from Validate is treated as no errors.
        If Not errors Is Nothing Then
            If Not QUALEZAValidator.check_and_display(errors, False) Then
                Return False
            End If
        End If

        Dim FS As FileStream = Nothing
        Dim SW As StreamWriter = Nothing
        Try

            ' FileMode.Create creates the file or empties an existing one, so the old contents are
            ' gone from this point even if a later write fails.
            FS = New FileStream(FileName, FileMode.Create)

            If FS Is Nothing Then
                Throw New Exception("Could not Open File Stream")
            End If
            SW = New StreamWriter(FS)

            Dim str As String
            Dim manhole As QUALEZASystem.ManholeSewer
            Dim element As FSAGUIElement

            ' Every field is separated by space-comma-space, except in the all-zero basin line
            ' written for manholes without a sewer.
            Dim delimiter As String = " , "
            str = target.Name

            ' Name and description are each cut to their first 60 characters, so a 75-character
            ' name is written as its first 60.
            If str.Length > 60 Then
                str = str.Remove(60)
            End If

            SW.WriteLine(str)
            str = target.Description

            If str.Length > 60 Then
                str = str.Remove(60)
            End If

            SW.WriteLine(str)

            ' Ten numeric design values in fixed order, then Y or N for ZENDELIXTc. The reader
            ' depends on each position.
            str = target.MinBuriedFt
            str = str & delimiter & target.Dmin
            str = str & delimiter & target.Vmax
            str = str & delimiter & target.Vmin
            str = str & delimiter & target.exInfo_Wmin
            str = str & delimiter & target.exInfo_Ss
            str = str & delimiter & target.Kd
            str = str & delimiter & target.Lmax_r
            str = str & delimiter & target.Lmax_u
            str = str & delimiter & target.Cu
            str = str & delimiter
            If target.ZENDELIXTc = QUALEZASystem.YesNo.Yes Then str = str & "Y" Else str = str & "N"
            SW.WriteLine(str)

            str = ""
            ' The method line holds 1 for the formula method and 2 for any other intensity method,
            ' then the return period. The same test picks the layout of the next line.
            If target.IType = UDSMathStructures.IntensityMethod.Formula Then
                str = str + "1"
            Else
                str = str + "2"
            End If
            str = str & delimiter & target.retPd


            SW.WriteLine(str)

            '-- Write Rainfall Formula
            If target.IType = UDSMathStructures.IntensityMethod.Formula Then
                ' The formula method writes four coefficients. Otherwise seven table values are
                ' written in the order of their name suffixes, from 005 to 120.
                str = target.IForm_P1
                str = str & delimiter & target.IForm_A
                str = str & delimiter & target.IForm_B
                str = str & delimiter & target.IForm_C
            Else
                str = target.ITable_005
                str = str & delimiter & target.ITable_010
                str = str & delimiter & target.ITable_020
                str = str & delimiter & target.ITable_030
                str = str & delimiter & target.ITable_040
                str = str & delimiter & target.ITable_060
                str = str & delimiter & target.ITable_120
            End If
            SW.WriteLine(str)
            ' The count covers the whole Elements collection, while the loop below writes lines
            ' only for elements whose exact type is ManholeSewer.
            entryCount = target.Elements.Count
            SW.WriteLine(entryCount)
            For Each element In target.Elements.Values
                'if the element is a sewer, export it
                If element.GetType() Is GetType(QUALEZASystem.ManholeSewer) Then
                    manhole = element
                    'write the first line of the data for the sewer
                    '1   Manhole Number
                    '2   Manhole Zu
                    '3   Sewer Count
                    '4   SewerNumberList

                    '1
                    str = Nothing
                    ' The first manhole line holds the number, Zu, sewer number and child count,
                    ' followed by exactly four child sewer-number slots.
                    str = manhole.ManholeNumber.ToString & delimiter
                    str = str & manhole.Manhole_Zu & delimiter
                    str = str & manhole.SewerNumber.ToString & delimiter
                    str = str & manhole.Children.Count.ToString

                    ' Reset then MoveNext places the enumerator on the first child before Value is
                    ' read. The loop always fills four slots. With two children, iteration 0
                    ' writes the first and advances, iteration 1 writes the second, and iterations
                    ' 2 and 3 write 0, giving "a , b , 0 , 0". With no children all four slots are
                    ' 0, and with more than four only the first four are listed.
                    Dim childEnumerator As System.Collections.IDictionaryEnumerator = manhole.Children.GetEnumerator
                    childEnumerator.Reset()
                    childEnumerator.MoveNext()
                    Dim iter As Integer = 0
                    Do
                        If iter < manhole.Children.Count - 1 Then
                            str = str + delimiter + DirectCast(childEnumerator.Value, QUALEZASystem.ManholeSewer).SewerNumber.ToString
                            childEnumerator.MoveNext()
                        ElseIf iter = manhole.Children.Count - 1 Then
                            str = str + delimiter + DirectCast(childEnumerator.Value, QUALEZASystem.ManholeSewer).SewerNumber.ToString
                        Else
                            str = str + delimiter + "0"
                        End If
                        iter = iter + 1
                    Loop Until iter = 4

                    SW.WriteLine(str)


                    '2
                    str = Nothing
                    ' A sewer number of 0 marks a manhole without a sewer. Its second line is nine
                    ' zeros, matching the nine flow and basin fields written in the other branch.
                    If manhole.SewerNumber = 0 Then
                        str = "0,0,0,0,0,0,0,0,0"
                    Else

                        ' Total and local flow come first, then the seven basin values.
                        str = manhole.Sewer_Qtotal
                        str = str + delimiter + manhole.Sewer_Qlocal
                        str = str + delimiter + manhole.Basin_A
                        str = str + delimiter + manhole.Basin_C
                        str = str + delimiter + manhole.Basin_C5
                        str = str + delimiter + manhole.Basin_Lo
                        str = str + delimiter + manhole.Basin_So
                        str = str + delimiter + manhole.Basin_Lf
                        str = str + delimiter + manhole.Basin_Vf
                    End If
                    SW.WriteLine(str)

                End If
            Next element


            'Second, determine how many entries to the manhole list there will be
            entryCount = target.Elements.Count - 1
            'Write this to the file
            str = entryCount.ToString
            ' The sewer count is one less than the number of elements. It equals the number of
            ' lines written below only when exactly one element has sewer number 0.
            SW.WriteLine(str)

            'now write the sewers and junctions
            For Each element In target.Elements.Values
                'if the element is a sewer, export it
                manhole = element

                ' The line above casts every element to ManholeSewer, so any other element type
                ' throws and ends the save through the Catch. Manholes with sewer number 0 produce
                ' no sewer line.
                If manhole.SewerNumber = 0 Then Continue For

                str = Nothing
                str = manhole.SewerNumber.ToString
                str = str + delimiter + manhole.Sewer_Ls
                str = str + delimiter + manhole.Sewer_Ss
                str = str + delimiter + manhole.upstreamCrown.ToString
                str = str + delimiter + manhole.Sewer_N
                str = str + delimiter + manhole.Sewer_Kb
                str = str + delimiter + manhole.Sewer_Km
                ' Cross-section shape is coded 3 for ELLIPSE, 2 for BOX and 1 for any other type.
                If manhole.Sewer_Type = UDSMathStructures.SewerType.ELLIPSE Then
                    str = str + delimiter + "3"
                ElseIf manhole.Sewer_Type = UDSMathStructures.SewerType.BOX Then
                    str = str + delimiter + "2"
                Else
                    str = str + delimiter + "1"
                End If
                str = str + delimiter + manhole.Sewer_Rise
                str = str + delimiter + manhole.Sewer_Span
                SW.WriteLine(str)
            Next element

            ' The writer is flushed before the stream so its buffered text reaches the file before
            ' both are closed.
            SW.Flush()
            FS.Flush()

            SW.Close()
            FS.Close()
            SW = Nothing
            FS = Nothing

        Catch ex As Exception

            ' Cleanup runs only if the writer was created. Each step has its own empty Try, so a
            ' failure in one step does not stop the closes that follow.
            If SW IsNot Nothing Then
                Try
                    SW.Flush()
                    FS.Flush()
                Catch
                End Try

                Try
                    SW.Close()
                Catch
                End Try
                Try
                    FS.Close()
                Catch
                End Try
                SW = Nothing
                FS = Nothing
            End If

            ' The error is reported here, so the caller only receives False.
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Public Overrides ReadOnly Property FileExtension() As String
        Get
            ' The extension is given without a leading dot.
            Return "dat"
        End Get
    End Property

    Public Overrides ReadOnly Property Filter() As String
        Get
            ' The filter uses the description|pattern pair form read by file dialogs.
            Return "*.dat QUALEZA File|*.dat"
        End Get
    End Property

    Public Overrides ReadOnly Property FriendlyName() As String
        Get
            Return "QUALEZA DAT Saver"
        End Get
    End Property

    Public Overrides ReadOnly Property Functionality() As Integer
        Get
            Return 100
        End Get
    End Property

    Public Overrides ReadOnly Property RequiredModuleInterfaceVersion() As Integer
        Get
            Return 2
        End Get
    End Property


End Class
End Namespace
