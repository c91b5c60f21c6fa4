' Turns the attached QUALEZA system's input data into a plain-text report and hands it to the
' inherited printing machinery. BeginPrint checks the system type and writes the system
' description, general parameters and rainfall settings. It then writes five fixed-width tables
' built from the ManholeSewer elements: network links, flow data, sub-basin data, sewer design
' data and sewer geometry. All text goes through a StringWriter into one StringBuilder. The base
' class's reader, font and first line are set only at the end, so printing depends on BeginPrint
' having run to completion.
Option Strict On

Imports TELRORIA
Imports System.Text
Imports QUALEZA.UDSMathStructures

Public Class QUALEZA_InputPrinter
    Inherits BasicInputPrinter


    ''' <summary>
    ''' Runs when printing starts. Every table row is built the same way: values go into point_strs,
    ''' each cell is cut to a set length and left-padded to a fixed width, and the cells are written
    ''' side by side on one line, so the columns line up only in a fixed-pitch font.
    ''' </summary>
    Protected Overrides Sub BeginPrint(ByVal s As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        Dim S_QUALEZA As QUALEZASystem

        ' Anything that is not a QUALEZASystem, or derived from it, stops here with a message
        ' and leaves no reader set for printing.
        If GetType(QUALEZA.QUALEZASystem).IsAssignableFrom(Me.MyAttachedSystem.GetType) Then
            S_QUALEZA = CType(MyAttachedSystem, QUALEZASystem)
        Else
            MsgBox("Incorrect System Type!")
            Exit Sub
        End If

        ' Capacity 1024 is only a starting size; the builder grows as the report gets longer.
        Dim ST As New StringBuilder(1024)
        Dim SW As New System.IO.StringWriter(ST)

        Dim chr_tab As Char = ControlChars.Tab
        Dim S1 As String

        Dim sewer As QUALEZA.QUALEZASystem.ManholeSewer
        Dim e_sub As FSAGUIElement
        Dim e_child As FSAGUIElement

        '-Print basin Sytem Parameters
        SW.WriteLine()
        SW.WriteLine()

        S1 = "System Description"
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Title: " & S_QUALEZA.Name
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Description: " & S_QUALEZA.Description
        SW.WriteLine(S1)


        SW.WriteLine()
        S1 = "General System Parameters"
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Minimum Buried Depth (ft): " & S_QUALEZA.MinBuriedFt.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Minimum Pipe Size (in): " & S_QUALEZA.Dmin.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Maximum Sewer Velocity (fps): " & S_QUALEZA.Vmax.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Minimum Sewer Velocity (fps): " & S_QUALEZA.Vmin.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        ' Values are printed in their default ToString form, so no unit conversion or rounding
        ' happens here; the units in each label are only text.
        S1 = "Maximum Flow Depth to Sewer Size Ratio (x:1): " & S_QUALEZA.Kd.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Minimum Trench Width (ft): " & S_QUALEZA.exInfo_Wmin.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Trench Side Slope (1V:zH): " & S_QUALEZA.exInfo_Ss.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Maximum Rural Overland Flow Length (ft): " & S_QUALEZA.Lmax_r.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Maximum Urban Overland Flow Length (ft): " & S_QUALEZA.Lmax_u.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Urban Flow Factor: " & S_QUALEZA.Cu.ToString
        SW.WriteLine(S1)


        SW.WriteLine()
        S1 = "Rainfall Parameters"
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Rainfall calculation Method: " & S_QUALEZA.IType.ToString
        SW.WriteLine(S1)
        SW.Write(chr_tab)
        S1 = "Rainfall Return Period (years): " & S_QUALEZA.retPd.ToString
        SW.WriteLine(S1)


        ' Table mode prints the seven stored intensities for 5 to 120 minutes. Any other IType
        ' prints the formula inputs P1, A, B and C instead, so only one of the two sets appears in
        ' a report.
        If S_QUALEZA.IType = IntensityMethod.Table Then
            SW.Write(chr_tab)
            S1 = "Tabular Rainfall Values:"
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "5 Min: " & S_QUALEZA.ITable_005.ToString
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "10 Min: " & S_QUALEZA.ITable_010.ToString
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "20 Min: " & S_QUALEZA.ITable_020.ToString
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "30 Min: " & S_QUALEZA.ITable_030.ToString
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "40 Min: " & S_QUALEZA.ITable_040.ToString
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "60 Min: " & S_QUALEZA.ITable_060.ToString
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "120 Min: " & S_QUALEZA.ITable_120.ToString
            SW.WriteLine(S1)
        Else
            SW.Write(chr_tab)
            S1 = "Total Rainfall Depth: " & S_QUALEZA.IForm_P1.ToString
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            S1 = "Emperical Consatnts:"
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "A: " & S_QUALEZA.IForm_A.ToString
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "B: " & S_QUALEZA.IForm_B.ToString
            SW.WriteLine(S1)
            SW.Write(chr_tab)
            SW.Write(chr_tab)
            S1 = "C: " & S_QUALEZA.IForm_C.ToString
            SW.WriteLine(S1)
        End If
        '-End Print basin Sytem Parameters

        '-\/ Print Manhole network data
        SW.WriteLine()
        SW.WriteLine()

        SW.Write("Total Number of Manholes: ")
        ' The count lands on the same line as its caption because the caption is written with
        ' Write, not WriteLine.
        SW.WriteLine(S_QUALEZA.Manholes)
        SW.WriteLine()

        S1 = "Manhole Network Data"
        SW.WriteLine(S1)

        ' Seven slots, indexes 0 to 6, reused by every table. Each loop reads only the slots its
        ' table needs (six, seven, five, seven and four), so leftovers from an earlier table never
        ' print.
        Dim point_strs(6) As String

        point_strs(0) = "ID"
        point_strs(1) = "Output"
        point_strs(2) = "Input 1"
        point_strs(3) = "Input 2"
        point_strs(4) = "Input 3"
        point_strs(5) = "Input 4"


        For tab_ind As Integer = 0 To 5


            ' Headers longer than 11 characters are cut to 11 and then padded to 12, so at least
            ' one space separates adjacent columns; for example, 'Input 1' (7 characters) gets
            ' five leading spaces.
            If point_strs(tab_ind).Length > 11 Then
                point_strs(tab_ind) = point_strs(tab_ind).Remove(11)
            End If

            point_strs(tab_ind) = point_strs(tab_ind).PadLeft(12)

            SW.Write(point_strs(tab_ind))
        Next


        SW.WriteLine()
        For Each e_sub In S_QUALEZA.Elements.Values
            ' This is an exact type match, so elements of a class derived from ManholeSewer get no
            ' row here, unlike the child test below, which also accepts derived types.
            If e_sub.GetType Is GetType(QUALEZASystem.ManholeSewer) Then
                SW.WriteLine()
                sewer = CType(e_sub, QUALEZASystem.ManholeSewer)


                'Print children
                Dim child_index As Integer
                ' Each row lists the manhole, the sewer leaving it, and the sewers of up to four
                ' of its children, all by number.
                point_strs(0) = sewer.ManholeNumber.ToString

                child_index = sewer.SewerNumber

                ' A negative sewer number prints as 0, the same text used for empty input slots.
                If child_index >= 0 Then point_strs(1) = child_index.ToString Else point_strs(1) = "0"

                ' Children fill slots 2 to 5 in the order the Children collection gives them, so
                ' 'Input 1' is the first ManholeSewer child, not a sorted one; children that are
                ' not sewers are skipped without using a slot.
                child_index = 2

                For Each e_child In sewer.Children.Values
                    If GetType(QUALEZASystem.ManholeSewer).IsAssignableFrom(e_child.GetType) Then
                        point_strs(child_index) = CType(e_child, QUALEZASystem.ManholeSewer).SewerNumber.ToString
                        child_index += 1
                    End If
                Next

                ' Fills the unused input slots with '0', from child_index up to slot 5. With one
                ' child, child_index is 3 and i runs from 0 to 2, filling slots 3, 4 and 5.
                If child_index <= 5 Then
                    For i As Integer = 0 To 4 - (child_index) + 1

                        point_strs(child_index + i) = "0"

                    Next

                End If

                For tab_ind As Integer = 0 To 5


                    ' Data cells are cut to 10 characters rather than 11, leaving at least two
                    ' spaces before each value. Cutting drops digits without rounding:
                    ' 123.456789012 becomes '123.456789' and then '  123.456789'.
                    If point_strs(tab_ind).Length > 10 Then
                        point_strs(tab_ind) = point_strs(tab_ind).Remove(10)
                    End If

                    point_strs(tab_ind) = point_strs(tab_ind).PadLeft(12)

                    SW.Write(point_strs(tab_ind))
                Next


                '-/\ Print Manhole network data

                SW.WriteLine()
            End If

        Next


        SW.WriteLine()
        S1 = "Manhole Flow Data"
        SW.WriteLine(S1)

        point_strs(0) = "ID"
        point_strs(1) = "Elevation"
        point_strs(2) = "Known Flow"
        point_strs(3) = "Local Flow"
        point_strs(4) = "Drain Area"
        point_strs(5) = "Runoff Cof"
        point_strs(6) = "5yr Coeff."

        For tab_ind As Integer = 0 To 6


            If point_strs(tab_ind).Length > 11 Then
                point_strs(tab_ind) = point_strs(tab_ind).Remove(11)
            End If

            point_strs(tab_ind) = point_strs(tab_ind).PadLeft(12)

            SW.Write(point_strs(tab_ind))
        Next

        SW.WriteLine()

        ' The flow table walks Elements.Values again with the same exact-type test. Its rows
        ' therefore cover the same manholes in the same order as the network table, as long as the
        ' collection is not changed between the loops.
        For Each e_sub In S_QUALEZA.Elements.Values
            If e_sub.GetType Is GetType(QUALEZASystem.ManholeSewer) Then
                SW.WriteLine()
                sewer = CType(e_sub, QUALEZASystem.ManholeSewer)
                point_strs(0) = sewer.ManholeNumber.ToString
                point_strs(1) = sewer.Manhole_Zu.ToString
                point_strs(2) = sewer.Sewer_Qtotal.ToString
                point_strs(3) = sewer.Sewer_Qlocal.ToString
                point_strs(4) = sewer.Basin_A.ToString
                point_strs(5) = sewer.Basin_C.ToString
                point_strs(6) = sewer.Basin_C5.ToString


                For tab_ind As Integer = 0 To 6


                    If point_strs(tab_ind).Length > 10 Then
                        point_strs(tab_ind) = point_strs(tab_ind).Remove(10)
                    End If

                    point_strs(tab_ind) = point_strs(tab_ind).PadLeft(12)

                    SW.Write(point_strs(tab_ind))
                Next


                '-/\ Print Manhole flow data
                SW.WriteLine()
            End If

        Next


        '-\/ Print Basin data
        SW.WriteLine()
        S1 = "Manhole Sub Basin Data"
        SW.WriteLine(S1)
        point_strs(0) = "ID"
        point_strs(1) = "Ol. Length"
        point_strs(2) = "Ol. Slope"
        point_strs(3) = "Gutter Lngth"
        point_strs(4) = "Gutter Vel."

        For tab_ind As Integer = 0 To 4


            ' Sub-basin columns are wider: text is cut to 12 and padded to 14, so 'Gutter Lngth'
            ' (12 characters) fits whole and gets two leading spaces.
            If point_strs(tab_ind).Length > 12 Then
                point_strs(tab_ind) = point_strs(tab_ind).Remove(12)
            End If

            point_strs(tab_ind) = point_strs(tab_ind).PadLeft(14)

            SW.Write(point_strs(tab_ind))
        Next

        SW.WriteLine()

        For Each e_sub In S_QUALEZA.Elements.Values
            If e_sub.GetType Is GetType(QUALEZASystem.ManholeSewer) Then
                SW.WriteLine()
                sewer = CType(e_sub, QUALEZASystem.ManholeSewer)
                point_strs(0) = sewer.ManholeNumber.ToString
                point_strs(1) = sewer.Basin_Lo.ToString
                point_strs(2) = sewer.Basin_So.ToString
                point_strs(3) = sewer.Basin_Lf.ToString
                point_strs(4) = sewer.Basin_Vf.ToString

                For tab_ind As Integer = 0 To 4

                    If point_strs(tab_ind).Length > 12 Then
                        point_strs(tab_ind) = point_strs(tab_ind).Remove(12)
                    End If

                    point_strs(tab_ind) = point_strs(tab_ind).PadLeft(14)

                    SW.Write(point_strs(tab_ind))
                Next

                SW.WriteLine()
            End If

        Next


        '-\/ Print Reach Design Data

        SW.WriteLine()
        ' Unlike the manhole count, this count goes on its own tabbed line under the caption.
        SW.WriteLine("Total Number of Sewers")
        SW.Write(chr_tab)
        SW.WriteLine(S_QUALEZA.Sewers)

        SW.WriteLine()
        S1 = "Sewer Design Data"
        SW.WriteLine(S1)
        point_strs(0) = "ID"
        point_strs(1) = "Length"
        point_strs(2) = "Slope"
        point_strs(3) = "Upper Elev"
        point_strs(4) = "Mannings N"
        point_strs(5) = "Bend Loss"
        point_strs(6) = "Lat. Loss"

        For tab_ind As Integer = 0 To 6


            If point_strs(tab_ind).Length > 11 Then
                point_strs(tab_ind) = point_strs(tab_ind).Remove(11)
            End If

            point_strs(tab_ind) = point_strs(tab_ind).PadLeft(12)

            SW.Write(point_strs(tab_ind))
        Next

        SW.WriteLine()

        For Each e_sub In S_QUALEZA.Elements.Values
            If e_sub.GetType Is GetType(QUALEZASystem.ManholeSewer) Then
                sewer = CType(e_sub, QUALEZASystem.ManholeSewer)
                ' Sewer number 0 is the number the validator treats as the system outfall. It gets
                ' no row in either sewer table, though its manhole still appears in the three
                ' manhole tables.
                If sewer.SewerNumber <> 0 Then
                    SW.WriteLine()
                    point_strs(0) = sewer.SewerNumber.ToString
                    point_strs(1) = sewer.Sewer_Ls.ToString
                    point_strs(2) = sewer.Sewer_Ss.ToString
                    point_strs(3) = sewer.Sewer_Zu.ToString
                    point_strs(4) = sewer.Sewer_N.ToString
                    point_strs(5) = sewer.Sewer_Kb.ToString
                    point_strs(6) = sewer.Sewer_Km.ToString


                    For tab_ind As Integer = 0 To 6
                        If point_strs(tab_ind).Length > 10 Then
                            point_strs(tab_ind) = point_strs(tab_ind).Remove(10)
                        End If

                        point_strs(tab_ind) = point_strs(tab_ind).PadLeft(12)

                        SW.Write(point_strs(tab_ind))
                    Next

                    SW.WriteLine()
                End If

            End If

        Next


        '-\/ Print Reach Data

        SW.WriteLine()
        S1 = "Sewer Geometry"
        SW.WriteLine(S1)
        point_strs(0) = "ID"
        point_strs(1) = "Shape"
        point_strs(2) = "Dia. or Height"
        point_strs(3) = "Span or Width"


        For tab_ind As Integer = 0 To 3


            ' Header text is padded to 18; 'Dia. or Height' has 14 characters, so it is not cut
            ' and gets four leading spaces.
            If point_strs(tab_ind).Length > 18 Then
                point_strs(tab_ind) = point_strs(tab_ind).Remove(15)
            End If

            point_strs(tab_ind) = point_strs(tab_ind).PadLeft(18)

            SW.Write(point_strs(tab_ind))
        Next

        SW.WriteLine()

        For Each e_sub In S_QUALEZA.Elements.Values
            If e_sub.GetType Is GetType(QUALEZASystem.ManholeSewer) Then
                sewer = CType(e_sub, QUALEZASystem.ManholeSewer)
                If sewer.SewerNumber <> 0 Then
                    SW.WriteLine()
                    point_strs(0) = sewer.SewerNumber.ToString

                    ' Any shape other than ELLIPSE or BOX, including a value not named here, is
                    ' printed as 'Round'.
                    If sewer.Sewer_Type = UDSMathStructures.SewerType.ELLIPSE Then

                        point_strs(1) = "Ellipse"
                    ElseIf sewer.Sewer_Type = UDSMathStructures.SewerType.BOX Then
                        point_strs(1) = "Box"
                    Else
                        point_strs(1) = "Round"
                    End If

                    point_strs(2) = sewer.Sewer_Rise.ToString
                    point_strs(3) = sewer.Sewer_Span.ToString


                    For tab_ind As Integer = 0 To 3


                        ' Geometry cells are cut to 12 and padded to 18, so each value has at
                        ' least six leading spaces.
                        If point_strs(tab_ind).Length > 12 Then
                            point_strs(tab_ind) = point_strs(tab_ind).Remove(12)
                        End If

                        point_strs(tab_ind) = point_strs(tab_ind).PadLeft(18)

                        SW.Write(point_strs(tab_ind))
                    Next

                    SW.WriteLine()
                End If

            End If

        Next


        ' All report text is in ST by now; closing the writer does not clear the StringBuilder,
        ' which the reader below is built from.
        SW.Flush()

        SW.Close()

        ' The base class reads the report through MyReader, and LineBuffer is primed with its
        ' first line, which is empty because the report begins with two blank lines. Courier New
        ' gives every character the same width, which the padded columns rely on.
        Me.MyReader = New System.IO.StringReader(ST.ToString)
        Me.MyFont = New Font("Courier New", 8)
        Me.LineBuffer = MyReader.ReadLine
    End Sub


End Class
