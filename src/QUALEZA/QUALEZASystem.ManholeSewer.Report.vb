' Reporting, solver hand-off and file-loading logic for a combined manhole and sewer element, kept
' as one part of a partial class nested in the system class. The elevation helpers turn the stored
' upstream elevation into invert or crown values, and the HTML row builders rely on them and on
' the element's input strings and solver results to fill one table row each. getMathObj packs the
' element's basin, manhole and sewer data into a connection record for the math engine, and
' fromMathObj writes the engine's results back. computeHash, Update_Children and the two BSD
' readers handle change detection, child cleanup and reading fixed-layout binary records.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.IO
Imports Microsoft.Win32

Imports System.Reflection
Imports System.Runtime.InteropServices

Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography

Imports OpenPGrid

Imports TELRORIA
Imports TELRORIA.AppliedGeometry

Imports QUALEZA.UDSMathStructures
Imports QUALEZA.FSAVB6DLLWrapper

Partial Public Class QUALEZASystem
    Inherits TELRORIA.FSASystem

#Region " ManholeSewer Class Definition "
    Partial Public Class ManholeSewer
        Inherits TELRORIA.LineElement

#Region "Fields"

#End Region

#Region "Public Methods"
#Region "Output Validation and Display"
        ''' <summary>
        ''' Returns the upstream invert whichever datum the element stores. In crown mode the pipe
        ''' height is subtracted, using the solved height after a valid model run and the entered
        ''' height otherwise. For example, a crown of 105.0 with a height of 24 gives 105.0 - 24 /
        ''' 12 = 103.0.
        ''' </summary>
        Public Function upstreamInvert() As Double
            If Sewer_ElevType = ElevDatum.Invert Then
                Return sewer.Z_u
            Else
                ' When in crown mode, this is the upstream crown value
                ' Need to retrofit invert elevation from this
                If CType(Container, QUALEZASystem).Valid_Model_Run = YesNo.Yes Then
                    ' After a valid run, usedDims holds the size the solver chose, which can
                    ' differ from the entered size.
                    Return sewer.Z_u - (sewer.usedDims.H / 12)
                Else
                    Return sewer.Z_u - (sewer.givenDims.H / 12)
                End If
            End If
        End Function

        ''' <summary>
        ''' Mirror of upstreamInvert: in invert mode the pipe height divided by 12 is added, so an
        ''' invert of 100.0 with a height of 36 gives a crown of 103.0.
        ''' </summary>
        Public Function upstreamCrown() As Double
            If Sewer_ElevType = ElevDatum.Crown Then
                Return sewer.Z_u
            Else
                ' when in invert mode, this is the upstream invert
                ' Need to retrofit crown from this
                If CType(Container, QUALEZASystem).Valid_Model_Run = YesNo.Yes Then
                    Return sewer.Z_u + (sewer.usedDims.H / 12)
                Else
                    Return sewer.Z_u + (sewer.givenDims.H / 12)
                End If
            End If
        End Function

        ''' <summary>
        ''' Drops the upstream invert by length times slope. For example, with an invert of 100.0,
        ''' L_s = 200 and S_s = 0.005, the result is 99.0. The result follows the same invert/crown
        ''' and used/given height choice as upstreamInvert.
        ''' </summary>
        Public Function downstreamInvert() As Double
            Return upstreamInvert() - sewer.L_s * sewer.S_s
        End Function

        ''' <summary>
        ''' Same drop as downstreamInvert, applied to the crown, so crown and invert stay parallel
        ''' along the pipe.
        ''' </summary>
        Public Function downstreamCrown() As Double
            Return upstreamCrown() - sewer.L_s * sewer.S_s
        End Function

        ''' <summary>
        ''' Fills in whichever of upstream elevation, downstream elevation or slope is not given,
        ''' based on Sewer_ElevResolveType. It writes the result back through the string properties.
        ''' </summary>
        Private Sub resolveSlopeElevation()
            ' In VB a Static local in an instance method is kept per instance, so this guard
            ' blocks reentry only on the same element. Every exit path must reset it to False, or
            ' this element never resolves again. No initializer: its init flag would not serialize,
            ' and the host serializes the system for undo.
            Static inProc As Boolean

            If inProc Then Exit Sub ' don't reenter
            inProc = True

            ' Make sure we can resolve anything.
            Dim Zd_sng As Double
            ' A length that does not convert, or one that is zero or negative, stops resolution
            ' before any property is written. The guard is cleared on both of these paths.
            Dim L_s_sng As Double
            Try
                L_s_sng = CType(Sewer_Ls, Single)
                ' The form Not (x > 0) also rejects NaN, which would fail a plain x <= 0 test.
                If Not (L_s_sng > 0.0) Then
                    inProc = False
                    Exit Sub
                End If
            Catch ex As System.Exception
                inProc = False
                Exit Sub
            End Try

            ' We can resolve something.  Find out what to do
            Try
                Dim S_s_sng As Double
                Dim Zu_sng As Double
                ' Given the downstream elevation and the slope, it computes the upstream elevation
                ' as Zd + S_s * L. For example, Zd = 100, S_s = 0.01 and L = 200 give 102.
                If Sewer_ElevResolveType = ElevMethod.DNSPointSlope Then
                    ' We've got a slope, we neec the bottom of the pipe
                    S_s_sng = sewer.S_s
                    Zd_sng = CType(Sewer_Zd, Single)
                    Zu_sng = Zd_sng + S_s_sng * L_s_sng
                    Sewer_Zu = Zu_sng.ToString
                ElseIf Sewer_ElevResolveType = ElevMethod.UPSPointSlope Then
                    ' We've got a slope, we neec the top end of the pipe
                    S_s_sng = sewer.S_s
                    Zu_sng = CType(Sewer_Zu, Single)
                    Zd_sng = Zu_sng - S_s_sng * L_s_sng
                    Sewer_Zd = Zd_sng.ToString
                ElseIf Sewer_ElevResolveType = ElevMethod.TwoElev Then
                    ' We've got two elevations, we need the slope
                    Zu_sng = CType(Sewer_Zu, Single)
                    Zd_sng = CType(Sewer_Zd, Single)
                    S_s_sng = (((Zu_sng) - (Zd_sng)) / (L_s_sng) * 100.0)
                    Sewer_Ss = S_s_sng.ToString
                End If
            Catch ex As System.Exception
                inProc = False
                Exit Sub
            End Try

            inProc = False
        End Sub

        ''' <summary>
        ''' Builds one table row of the manhole's input values, each rounded to two decimals. The
        ''' values are stored as strings and parsed with Single.Parse, so a field that is not a
        ''' number throws and no row is produced.
        ''' </summary>
        Public Shared Function getManholeInputHTML(ByRef target_element As QUALEZASystem.ManholeSewer) As String
            Dim sw As New StringWriter
            sw.WriteLine("<tr align= ""center"">")
            sw.Write("<td>")
            sw.Write(target_element.Name)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Manhole_Zu).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Sewer_Qtotal).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Sewer_Qlocal).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Basin_A).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Basin_C).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Basin_C5).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Basin_Lo).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Basin_So).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Basin_Lf).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(Single.Parse(target_element.Basin_Vf).ToString("0.00"))
            sw.Write("</td>")

            sw.WriteLine("</tr>")
            Return sw.ToString()
        End Function


        ''' <summary>
        ''' Builds one row of the manhole's computed results, ending with a cell of warnings joined
        ''' with line breaks.
        ''' </summary>
        Public Shared Function getManholeOutputHTML(ByRef target_element As QUALEZASystem.ManholeSewer) As String
            Dim sw As New StringWriter
            sw.WriteLine("<tr align= ""center"">")
            sw.Write("<td>")
            sw.Write(target_element.Name)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Basin_To.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Basin_Tf.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Basin_Tc.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Basin_I.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Calc_Qlocal.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            ' The column holds Q_total divided by intensity. An intensity below 1e-8 prints 0.00
            ' instead, which avoids a division by zero. For example, Q = 12.0 and I = 3.0 print
            ' 4.00.
            If target_element.Manhole_I < 0.00000001 Then
                sw.Write("0.00")
            Else
                sw.Write((target_element.Sewer_Calc_Qtotal / target_element.Manhole_I).ToString("0.00"))
            End If
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Manhole_I.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Manhole_Tc.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Calc_Qtotal.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            Dim WarningMsg As String = ""
            ' Surface water is flagged when the upstream water level is above this manhole's
            ' Manhole_Zu.
            If target_element.Sewer_WU > CDbl(target_element.Manhole_Zu) Then
                WarningMsg += "Surface Water Present (Upstream)<br/>"
            End If
            ' The downstream check compares against the parent element's Manhole_Zu, so a root
            ' element with no parent gets no downstream warning.
            If Not target_element.Parent Is Nothing Then
                If target_element.Sewer_WD > CDbl(CType(target_element.Parent, QUALEZASystem.ManholeSewer).Manhole_Zu) Then
                    WarningMsg += "Surface Water Present (Downstream)<br/>"
                End If
            End If
            ' Tc is compared with To + Tf, using a 1e-8 tolerance so rounding noise raises no
            ' note. For example, To = 5, Tf = 3 and Tc = 10 gives "Used Minimum Tc", while Tc = 7
            ' gives the maximum note.
            If (target_element.Basin_Tc - target_element.Basin_To - target_element.Basin_Tf) > 0.00000001 Then
                WarningMsg += "Used Minimum Tc<br/>"
            ElseIf (target_element.Basin_To + target_element.Basin_Tf - target_element.Basin_Tc) > 0.00000001 Then
                WarningMsg += "Used ZENDELIX Tc Maximum<br/>"
            End If
            ' An empty warning string is replaced by a space so the cell is written with content.
            If WarningMsg.Length < 1 Then
                WarningMsg = " "
            End If
            sw.Write(WarningMsg)
            sw.Write("</td>")
            sw.WriteLine("</tr>")
            Return sw.ToString()
        End Function

        ''' <summary>
        ''' Builds one row of the sewer's inputs. Length, slope, n, Kb, Km, rise and span are
        ''' written as the stored strings, unformatted. Both elevations are derived and rounded, and
        ''' they are shown as inverts even when the element stores crowns.
        ''' </summary>
        Public Shared Function getSewerInputHTML(ByRef target_element As QUALEZASystem.ManholeSewer) As String
            Dim sw As New StringWriter
            sw.WriteLine("<tr align= ""center"">")
            sw.Write("<td>")
            sw.Write(target_element.Name)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Ls)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.downstreamInvert().ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Ss)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.upstreamInvert().ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_N)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Kb)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Km)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Type.ToString)
            sw.Write("</td>")

            Dim sizing_unit As String
            ' Box sections have their rise and span labelled in feet, and every other section type
            ' in inches.
            If target_element.Sewer_Type = SewerType.BOX Then
                sizing_unit = " ft"
            Else
                sizing_unit = " in"
            End If
            sw.Write("<td>")
            sw.Write(target_element.Sewer_Rise & sizing_unit)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Span & sizing_unit)
            sw.Write("</td>")
            sw.WriteLine("</tr>")

            Return sw.ToString()
        End Function

        ''' <summary>
        ''' Builds one row of the hydraulic results. The row covers full-pipe capacity, critical and
        ''' normal conditions, a flow-regime label and a velocity check against the system limits.
        ''' </summary>
        Public Shared Function getSewerFlowHTML(ByRef target_element As QUALEZASystem.ManholeSewer) As String
            Dim sw As New StringWriter
            sw.WriteLine("<tr align= ""center"">")
            sw.Write("<td>")
            sw.Write(target_element.Name)
            sw.Write("</td>")

            sw.Write("<td>")
            ' Capacity flow is V times A, with A divided by 144. For example, V = 5 and A = 288
            ' give 5 * 288 / 144 = 10.00.
            sw.Write((target_element.sewer.capacity.V * target_element.sewer.capacity.A / 144.0).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.sewer.capacity.V.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_CritD.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_CritV.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_NormD.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_NormV.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_NormFr.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            ' Checked in order: a Froude number near zero, or a surcharged length over 98% of the
            ' pipe length, counts as pressurized. For example, Ls = 100 and Luw = 99 exceed 98.
            ' Otherwise Fr > 1 is supercritical and any surcharged length adds "Jump". Below that
            ' it is subcritical, and any surcharged length adds "Surcharged".
            If Math.Abs(target_element.Sewer_NormFr) < 0.00000001 Then
                sw.Write("Pressurized")
            ElseIf target_element.Sewer_Luw > (0.98 * Single.Parse(target_element.Sewer_Ls)) Then
                sw.Write("Pressurized")
            Else
                If target_element.Sewer_NormFr > 1.0 Then
                    sw.Write("Supercritical<br/>")
                    If target_element.Sewer_Luw > 0.00000001 Then
                        sw.Write("Jump")
                    End If
                Else
                    sw.Write("Subcritical<br/>")
                    If target_element.Sewer_Luw > 0.00000001 Then
                        sw.Write("Surcharged")
                    End If
                End If
            End If
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Calc_Qtotal.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Luw.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            Dim V_sng As Double = target_element.Sewer_NormV

            ' Vmax and Vmin are parsed from the system's strings on each call. A normal velocity
            ' between them leaves the cell blank, and the high check wins if the limits overlap.
            If V_sng > Single.Parse(CType(target_element.Container, QUALEZASystem).Vmax) Then
                sw.Write("Velocity is Too High")
            ElseIf V_sng < Single.Parse(CType(target_element.Container, QUALEZASystem).Vmin) Then
                sw.Write("Velocity is Too Low")
            Else
                sw.Write(" ")
            End If
            sw.Write("</td>")

            sw.WriteLine("</tr>")
            Return sw.ToString()
        End Function

        ''' <summary>
        ''' Builds one row comparing the entered, suggested and used pipe sizes, with the
        ''' pressurized area divided by 144 and a cell of sizing warnings.
        ''' </summary>
        Public Shared Function getSewerSizingHTML(ByRef target_element As QUALEZASystem.ManholeSewer) As String
            Dim sw As New StringWriter
            sw.WriteLine("<tr align= ""center"">")
            sw.Write("<td>")
            sw.Write(target_element.Name)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Calc_Qtotal.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Type.ToString)
            sw.Write("</td>")

            Dim sizing_unit As String
            If target_element.Sewer_Type = SewerType.BOX Then
                sizing_unit = " ft"
            Else
                sizing_unit = " in"
            End If
            sw.Write("<td>")
            sw.Write(target_element.Sewer_Rise & sizing_unit)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Span & sizing_unit)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_CalcH.ToString("0.00") & sizing_unit)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_CalcW.ToString("0.00") & sizing_unit)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_UsedH.ToString("0.00") & sizing_unit)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_UsedW.ToString("0.00") & sizing_unit)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write((target_element.Sewer_PressA / 144.0).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            ' The warnings add up rather than exclude each other, so one pipe can show several
            ' lines. Each test uses the solver's used dimensions.
            If target_element.sewer.usedDims.H < CDbl(CType(target_element.Container, QUALEZASystem).Dmin) Then
                sw.Write("Height is too small.<br/>")
            End If
            If target_element.sewer.usedDims.W < CDbl(CType(target_element.Container, QUALEZASystem).Dmin) Then
                sw.Write("Width is too small.<br/>")
            End If

            ' A used size smaller than the solver's calculated size means the entered pipe was
            ' kept even though the solver suggested a larger one.
            If target_element.sewer.usedDims.H < target_element.sewer.calcDims.H Then
                sw.Write("Existing height is smaller<br/>than the suggested height.<br/>")
            End If
            If target_element.sewer.usedDims.W < target_element.sewer.calcDims.W Then
                sw.Write("Existing width is smaller<br/>than the suggested width.<br/>")
            End If


            ' The depth limit is the used height times the system Kd. For example, H = 24 and Kd =
            ' 0.8 set the limit at 19.2, so a normal depth of 20 is flagged.
            If target_element.Sewer_NormD > (target_element.sewer.usedDims.H * CDbl(CType(target_element.Container, QUALEZASystem).Kd)) Then
                sw.Write("Exceeds max. Depth/Rise")
            End If
            sw.Write("</td>")

            sw.WriteLine("</tr>")
            Return sw.ToString()
        End Function

        ''' <summary>
        ''' Builds one row of energy and hydraulic grade results, with the downstream value in each
        ''' pair written before the upstream one.
        ''' </summary>
        Public Shared Function getEGL_HTML(ByRef target_element As QUALEZASystem.ManholeSewer) As String
            Dim sw As New StringWriter
            sw.WriteLine("<tr align= ""center"">")
            sw.Write("<td>")
            sw.Write(target_element.Name)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.downstreamInvert().ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.upstreamInvert().ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Hb.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Hm.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_WD.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_WU.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_ED.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_Hf.ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write(target_element.Sewer_EU.ToString("0.00"))
            sw.Write("</td>")

            sw.WriteLine("</tr>")
            Return sw.ToString()

        End Function

        ''' <summary>
        ''' Builds one row of excavation quantities. Most values are string properties converted to
        ''' Single before formatting, so a value that does not convert throws.
        ''' </summary>
        Public Shared Function getExcavationHTML(ByRef target_element As QUALEZASystem.ManholeSewer) As String
            Dim sw As New StringWriter
            sw.WriteLine("<tr align= ""center"">")
            sw.Write("<td>")
            sw.Write(target_element.Name)
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write((CType(target_element.Sewer_Ls, Single)).ToString("0.00"))
            sw.Write("</td>")

            sw.Write("<td>")
            sw.Write((CType(target_element.ExInfo_t, Single)).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            sw.Write((CType(target_element.ExInfo_bed, Single)).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            sw.Write((CType(target_element.ExInfo_Wb, Single)).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            sw.Write((CType(target_element.ExInfo_Wd, Single)).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            sw.Write((CType(target_element.ExInfo_Hd, Single)).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            sw.Write((CType(target_element.ExInfo_Hcd, Single)).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            sw.Write((CType(target_element.ExInfo_Wu, Single)).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            sw.Write((CType(target_element.ExInfo_Hu, Single)).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            sw.Write((CType(target_element.ExInfo_Hcu, Single)).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            sw.Write((target_element.ExInfo_Vex).ToString("0.00"))
            sw.Write("</td>")
            sw.Write("<td>")
            ' The pipe is too shallow if either the upstream or the downstream cover is below
            ' MinBuriedFt. Both ends give the same message, and the upstream end is tested first.
            If target_element.ExInfo_Hcu < CSng(CType(target_element.Container, QUALEZASystem).MinBuriedFt) Then
                sw.Write("Sewer Too Shallow")
            ElseIf target_element.ExInfo_Hcd < CSng(CType(target_element.Container, QUALEZASystem).MinBuriedFt) Then
                sw.Write("Sewer Too Shallow")
            Else
                sw.Write(" ")
            End If
            sw.Write("</td>")
            sw.WriteLine("</tr>")

            Return sw.ToString()
        End Function
#End Region

#Region "MathStructures Interface"
        ''' <summary>
        ''' Packs this element into a connection record for the math engine. Parent links become
        ''' sewer numbers, and 0 marks the root.
        ''' </summary>
        Public Function getMathObj() As UDSMathStructures.ElementConnection

            Dim mathObj As New UDSMathStructures.ElementConnection

            ' Set up upstream and downstream connections
            If Parent Is Nothing Then
                mathObj.parentId = 0
            Else
                mathObj.parentId = CType(Parent, ManholeSewer).SewerNumber
            End If

            mathObj.element.ID = SewerNumber

            ' Sewer number 0 has its own basin and sewer inputs zeroed on this element itself, so
            ' they stay zero after the method returns.
            If SewerNumber = 0 Then
                basin.A = 0
                basin.C = 0
                basin.C_5 = 0
                basin.L_f = 0
                basin.L_o = 0
                basin.S_o = 0
                basin.V_f = 0

                sewer.crossSection = SewerType.CIRCULAR
                sewer.givenDims.H = 0
                sewer.givenDims.W = 0
                sewer.givenFlow.Q_local = 0
                sewer.givenFlow.Q_total = 0
                sewer.K_b = 0
                sewer.K_m = 0
                sewer.L_s = 0
                sewer.n = 0
                sewer.S_s = 0
                sewer.Z_u = 0

            End If

            ' The inputs are assigned first and the result fields cleared after, so the engine
            ' starts with no results left from a previous run. exInfo is not taken from this
            ' element and is only zeroed.
            mathObj.element.basin = Me.basin
            mathObj.element.manhole = Me.manhole
            mathObj.element.sewer = Me.sewer
            mathObj.element.basin.To_basin = 0
            mathObj.element.basin.Tf_basin = 0
            mathObj.element.basin.Tc_basin = 0
            mathObj.element.basin.I_basin = 0
            mathObj.element.basin.Tc_manhole = 0
            mathObj.element.basin.I_manhole = 0
            mathObj.element.sewer.calcDims.H = 0
            mathObj.element.sewer.calcDims.W = 0
            mathObj.element.sewer.usedDims.H = 0
            mathObj.element.sewer.usedDims.W = 0
            mathObj.element.sewer.calcFlow.Q_local = 0
            mathObj.element.sewer.calcFlow.Q_total = 0
            mathObj.element.sewer.critCond.D = 0
            mathObj.element.sewer.critCond.V = 0
            mathObj.element.sewer.critCond.A = 0
            mathObj.element.sewer.critCond.P = 0
            mathObj.element.sewer.critCond.Fr = 0
            mathObj.element.sewer.capacity.D = 0
            mathObj.element.sewer.capacity.V = 0
            mathObj.element.sewer.capacity.A = 0
            mathObj.element.sewer.capacity.P = 0
            mathObj.element.sewer.capacity.Fr = 0
            mathObj.element.sewer.pressCond.D = 0
            mathObj.element.sewer.pressCond.V = 0
            mathObj.element.sewer.pressCond.A = 0
            mathObj.element.sewer.pressCond.P = 0
            mathObj.element.sewer.pressCond.Fr = 0
            mathObj.element.sewer.normCond.D = 0
            mathObj.element.sewer.normCond.V = 0
            mathObj.element.sewer.normCond.A = 0
            mathObj.element.sewer.normCond.P = 0
            mathObj.element.sewer.normCond.Fr = 0

            mathObj.element.sewer.H_b = 0
            mathObj.element.sewer.H_m = 0
            mathObj.element.sewer.H_f = 0
            mathObj.element.sewer.L_u = 0
            mathObj.element.sewer.HGL_D = 0
            mathObj.element.sewer.HGL_U = 0
            mathObj.element.sewer.EGL_D = 0
            mathObj.element.sewer.EGL_U = 0

            mathObj.element.exInfo.Wt_D = 0
            mathObj.element.exInfo.He_D = 0
            mathObj.element.exInfo.Hc_D = 0
            mathObj.element.exInfo.Wt_U = 0
            mathObj.element.exInfo.He_U = 0
            mathObj.element.exInfo.Hc_U = 0
            mathObj.element.exInfo.t = 0
            mathObj.element.exInfo.bed = 0
            mathObj.element.exInfo.Wb = 0
            mathObj.element.exInfo.V_ex = 0

            Return mathObj
        End Function

        ' Called when the VB wrapper calls the .Calculate method for a sewer.
        ' This sets the VB wrapper "copies" equal to those values calculated 
        ' by the math engine.  If you add an output or input field, make sure and add it
        ' here, whether it can / can change or not.  Omitting it may result in lost data.
        Public Sub fromMathObj(ByRef mathObj As UDSMathStructures.ElementConnection)

            ' The whole basin, manhole, sewer and excavation records are replaced from the
            ' engine's record, so any field left out of these structures would be lost here.
            Me.basin = mathObj.element.basin
            Me.manhole = mathObj.element.manhole
            Me.sewer = mathObj.element.sewer
            Me.exInfo = mathObj.element.exInfo

            ' For invert-based elements (only), we set an upstream crown elevation in the math object
            ' To keep consistency with this app, however, we just reset the upstream invert here.
            If sewer.isInvert = UDSMathStructures.CBOOLStructure.CBOOL_FALSE Then
                ' The height is added back to restore the app's convention. For example, a
                ' returned 100.0 with a used height of 36 becomes 103.0.
                sewer.Z_u = sewer.Z_u + (sewer.usedDims.H / 12)
            End If
        End Sub
#End Region

#Region "IFSAGUIContainer method to resolve manhole/sewer conflicts"

        ''' <summary>
        ''' Produces a 16-byte MD5 digest of the element's hydraulic state. It covers the downstream
        ''' elevation field and the basin, manhole, sewer and excavation records, serialized one
        ''' after another into one stream. Name, position and children are not included. Changing
        ''' the serialization order or the set of fields changes every digest, so digests made
        ''' before and after such a change will not match.
        ''' </summary>
        Public Function computeHash() As Byte()
            'Create a serialized version of the manhole to send to the
            'Serialization/Deserialization progress
            Dim quickformatter As New BinaryFormatter
            Dim quickcache As New MemoryStream
            quickformatter.Serialize(quickcache, m_DNSElev)
            quickformatter.Serialize(quickcache, basin)
            quickformatter.Serialize(quickcache, manhole)
            quickformatter.Serialize(quickcache, sewer)
            quickformatter.Serialize(quickcache, exInfo)

            Dim rawData As Byte() = quickcache.ToArray()

            Dim MD5Hasher As MD5 = Security.Cryptography.MD5.Create
            rawData = MD5Hasher.ComputeHash(rawData)
            Return rawData
        End Function

        ''' <summary>
        ''' Rebuilds the child collection so it holds only manhole/sewer elements. Returns False if
        ''' any other child had to be detached or if the rebuilt collection's count disagrees with
        ''' the number of elements added.
        ''' </summary>
        Public Function Update_Children() As Boolean
            Dim retVal As Boolean = True
            Dim newContainer = New FSAGUIElementCollection(Me.Children.Container(True))
            Dim sewerCount As Integer = 0
            ' Sized one past the child count, so it can hold the key of every child that might be
            ' removed.
            Dim tempArr(Me.Children.Count) As String
            Dim actionCount As Integer = 0
            For Each thisElement As FSAGUIElement In Me.Children.Values
                If GetType(ManholeSewer).IsAssignableFrom(thisElement.GetType) Then
                    newContainer.AddElement(thisElement)
                    sewerCount += 1
                Else
                    ' Keys are collected here and removed after the loop, because removing from
                    ' Children while enumerating its Values would break the enumeration.
                    tempArr(actionCount) = thisElement.Key

                    actionCount += 1
                    CType(thisElement, IFSAGUIChild).Parent = Nothing
                    Dim connect_y As Double = CType(thisElement, IFSAGUITwinPointObject).ParentConnectPoint.Y
                    Dim connect_x As Double = CType(thisElement, IFSAGUITwinPointObject).ParentConnectPoint.X
                    ' A detached child's connect point is moved 25 units along Y, which separates
                    ' it from the point it was attached at.
                    connect_y += 25.0
                    CType(thisElement, IFSAGUITwinPointObject).ParentConnectPoint = New PointF(connect_x, connect_y)
                    retVal = False
                End If
            Next

            For i As Integer = 0 To actionCount - 1
                Children.Remove(tempArr(i))
            Next

            ' A difference here means AddElement did not keep every element passed to it.
            If sewerCount <> newContainer.Count Then
                MsgBox("Elements found does not match elements stored!")
                retVal = False
            End If

            Children = newContainer
            Return retVal
        End Function


#End Region

#Region "Methods for reading BSD files"
        ' used to set start up connections for flow based dictionary.
        ' "connections" can be nothing.
        Public Shared Function ManholeFromBSD(ByRef open_file_reader As BinaryReader, _
                                Optional ByRef connections As Sewer_Connection.Sewer_Connection_Dictionary = Nothing) As QUALEZASystem.ManholeSewer
            ' Reads one fixed-layout manhole record of 54 bytes and returns a new element. The
            ' record holds an Int16 manhole number, a Single elevation, an Int16 sewer number, an
            ' Int16 pipe count, four Int16 downstream slots and nine Singles of flow and basin
            ' data.
            Dim retVal As QUALEZASystem.ManholeSewer = New QUALEZASystem.ManholeSewer
            Dim nPipes As Integer

            Dim sint_dummy As Int16
            Dim sng_dummy As Single

            sint_dummy = open_file_reader.ReadInt16 ' Manhole Number from file.
            retVal.my_ManholeNumber = sint_dummy
            sng_dummy = open_file_reader.ReadSingle
            retVal.manhole.Z_e = sng_dummy

            sint_dummy = open_file_reader.ReadInt16
            retVal.SewerNumber = sint_dummy ' Sewer number
            If Not connections Is Nothing Then
                ' The sewer number read here is registered as this element's upstream link, which
                ' later flow-based lookups depend on.
                connections.SetUpstream(sint_dummy, retVal)
            End If

            sint_dummy = open_file_reader.ReadInt16 ' nPipes
            nPipes = CInt(sint_dummy)

            ' All four slots are always read so the reader stays aligned with the next field. Only
            ' the first nPipes slots are registered, so nPipes = 2 ignores slots 3 and 4.
            For i As Integer = 1 To 4
                sint_dummy = open_file_reader.ReadInt16
                If Not connections Is Nothing And i <= nPipes Then
                    connections.SetDownstream(sint_dummy, retVal)
                End If
            Next

            sng_dummy = open_file_reader.ReadSingle
            retVal.sewer.givenFlow.Q_total = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            retVal.sewer.givenFlow.Q_local = sng_dummy

            sng_dummy = open_file_reader.ReadSingle
            retVal.basin.A = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            retVal.basin.C = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            retVal.basin.C_5 = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            retVal.basin.L_o = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            ' Slope is set through the string property, unlike the other basin values, which go
            ' straight into the basin structure.
            retVal.Basin_So = CType(sng_dummy, String)
            sng_dummy = open_file_reader.ReadSingle
            retVal.basin.L_f = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            retVal.basin.V_f = sng_dummy

            ' The name is cleared, since the record carries no name.
            retVal.Name = Nothing

            Return retVal
        End Function

        ''' <summary>
        ''' Reads one fixed-layout sewer record of 36 bytes into an element that already exists in
        ''' sewer_system. The manhole records must therefore be loaded first, or the lookup fails
        ''' and an exception is thrown.
        ''' </summary>
        Public Shared Function SewerFromBSD(ByRef open_file_reader As BinaryReader, ByVal sewer_system As QUALEZASystem) As Boolean
            Dim sint_dummy As Int16
            Dim sng_dummy As Double
            Dim sewerTemp As QUALEZASystem.ManholeSewer

            sint_dummy = open_file_reader.ReadInt16 ' Sewer number (flow-based)
            sewerTemp = sewer_system.find_element(ElementTypes.Sewer, sint_dummy)

            If sewerTemp Is Nothing Then
                Throw New ApplicationException("Unreferenced sewer " & sint_dummy.ToString & " found loading file.")
            Else
                sewerTemp.my_SewerNumber = sint_dummy
            End If

            sng_dummy = open_file_reader.ReadSingle
            sewerTemp.sewer.L_s = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            ' Slope, rise and span go through their string properties, while length, elevation, n,
            ' Kb and Km are written straight into the sewer structure.
            sewerTemp.Sewer_Ss = sng_dummy.ToString
            sng_dummy = open_file_reader.ReadSingle
            sewerTemp.sewer.Z_u = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            sewerTemp.sewer.n = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            sewerTemp.sewer.K_b = sng_dummy
            sng_dummy = open_file_reader.ReadSingle
            sewerTemp.sewer.K_m = sng_dummy

            sint_dummy = open_file_reader.ReadInt16
            ' Type code 3 reads as an ellipse and code 2 as a box. Any other code, including
            ' unknown ones, falls back to circular.
            If sint_dummy = 3 Then
                sewerTemp.sewer.crossSection = SewerType.ELLIPSE
            ElseIf sint_dummy = 2 Then
                sewerTemp.sewer.crossSection = SewerType.BOX
            Else
                sewerTemp.sewer.crossSection = SewerType.CIRCULAR
            End If
            sng_dummy = open_file_reader.ReadSingle
            sewerTemp.Sewer_Rise = sng_dummy.ToString
            sng_dummy = open_file_reader.ReadSingle
            sewerTemp.Sewer_Span = sng_dummy.ToString
        End Function
#End Region
#End Region

    End Class

#End Region
End Class
