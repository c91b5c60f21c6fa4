' Lets a sewer-system module plug into the TELRORIA.FSASystem host: it reports module metadata and
' its loader and saver types, copies calculated sewer sizes and flows into the display fields of
' each ManholeSewer element, and exposes system-wide design parameters as text properties. Most of
' those properties read and write fields of systemParam, which getMathObj hands to the calculation
' side and fromMathObj replaces with its output. Clone builds a copy of a system and relinks its
' sewers through a Sewer_Connection_Dictionary, and valEquals compares two systems field by field
' and returns the differences as messages. Empty text stores NaN in a numeric parameter, and NaN
' reads back as empty text.
Imports System.Security.Permissions
Imports Serial_Collections
Imports System.ComponentModel
Imports System.ComponentModel.Design

Partial Public Class QUALEZASystem
    Inherits TELRORIA.FSASystem

#Region "Module Specific Public Variables"
#End Region

#Region "Public Methods and Functions Imposed by FSA.FSASystem Inharitance"
    Public Overrides ReadOnly Property About() As String
        Get
            Return "A Module for managing QUALEZA Systems with QualeZa 2009. QUALEZA was originally written by Alex Example. This module was written by Sam Sample with the assistance of Chris Placeholder"
        End Get
    End Property

    Public Overrides ReadOnly Property FriendlyName() As String
        Get
            Return "QUALEZA System Module"
        End Get
    End Property

    Public Overrides ReadOnly Property IsMasterForModule() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns a System.Type rather than an instance; PreferedSaver below gives the matching saver
    ''' type in the same way.
    ''' </summary>
    Public Overrides ReadOnly Property PreferedLoader() As System.Type
        Get
            Return GetType(QUALEZA.SWMMIO.BSDLoader)
        End Get
    End Property

    Public Overrides ReadOnly Property PreferedSaver() As System.Type
        Get
            Return GetType(QUALEZA.SWMMIO.BSDSaver)
        End Get
    End Property

    Public Overrides ReadOnly Property RequiredModuleInterfaceVersion() As Integer
        Get
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' Commits the current calculation results to the diplayed data for each element of the
    ''' QUALEZA system.
    ''' </summary>
    Public Sub commitModelResults(ByVal flowResults As Boolean, ByVal sizerResults As Boolean)
        ' Copies calculated results into the string fields the elements display. The flags choose
        ' which groups are copied: sizes (UsedH/UsedW into Rise/Span) and flows
        ' (Calc_Qtotal/Calc_Qlocal into Qtotal/Qlocal). Values are formatted to two decimals, so a
        ' Sewer_UsedH of 3.456 is shown as "3.46".
        Dim fsagui As TELRORIA.FSAGUIElement
        Dim elem As ManholeSewer
        For Each fsagui In Me.Elements.Values
            ' IsAssignableFrom accepts ManholeSewer and any type derived from it, and all other
            ' elements are skipped. This makes the CType below valid.
            If GetType(ManholeSewer).IsAssignableFrom(fsagui.GetType) Then
                elem = CType(fsagui, ManholeSewer)
                If sizerResults Then
                    elem.Sewer_Rise = elem.Sewer_UsedH.ToString("0.00")
                    elem.Sewer_Span = elem.Sewer_UsedW.ToString("0.00")
                End If
                If flowResults Then
                    elem.Sewer_Qtotal = elem.Sewer_Calc_Qtotal.ToString("0.00")
                    elem.Sewer_Qlocal = elem.Sewer_Calc_Qlocal.ToString("0.00")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does the opposite of commitModelResults and uses the same flags, writing "0.00" into the
    ''' same four display fields. The Sewer_Calc_* and Sewer_Used* values are left as they are, so a
    ''' later commit can show them again.
    ''' </summary>
    Public Sub revertModelResults(ByVal flowResults As Boolean, ByVal sizerResults As Boolean)
        Dim fsagui As TELRORIA.FSAGUIElement
        Dim elem As ManholeSewer
        For Each fsagui In Me.Elements.Values
            If GetType(ManholeSewer).IsAssignableFrom(fsagui.GetType) Then
                elem = CType(fsagui, ManholeSewer)
                If sizerResults Then
                    elem.Sewer_Rise = "0.00"
                    elem.Sewer_Span = "0.00"
                End If
                If flowResults Then
                    elem.Sewer_Qtotal = "0.00"
                    elem.Sewer_Qlocal = "0.00"
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts a tree in pre-order. It adds one for root_element and then recurses into each child.
    ''' tree_size is ByRef and only grows, so the caller must set it first. For example, starting at
    ''' 0, a root with two leaf children ends at 3. CType needs every visited element, leaves
    ''' included, to implement IFSAGUIParent, and recursion stops at an element whose Children is
    ''' empty.
    ''' </summary>
    Public Sub count_elements(ByRef root_element As TELRORIA.FSAGUIElement, ByRef tree_size As Integer)
        Dim fsagui As TELRORIA.FSAGUIElement
        tree_size += 1
        For Each fsagui In CType(root_element, TELRORIA.IFSAGUIParent).Children.Values
            count_elements(root_element:=fsagui, tree_size:=tree_size)
        Next
    End Sub

#End Region

#Region "Public Methods Implementing UDSMathStructures (High Level)"
    ''' <summary>
    ''' Returns the UDSGLOBALPARAM structure required for the Math Model. The information from the GUI structures should all be fused into this one object. It will then be sent to the QUALEZA.dll library for Calculations. The input and the output of the QUALEZA.dll will be UDSLOBALPARAM objects.  
    ''' </summary>
    ''' <returns>UDSMathStructures.UDSGlobalParam</returns>
    Public Function getMathObj() As UDSMathStructures.UDSGlobalParam
        ' Starts from the system-wide parameters held in systemParam, which the string properties
        ' in this class read and write.
        Dim math_system As UDSMathStructures.UDSGlobalParam
        math_system = systemParam
        ' Sets the V_total total in exInfo to zero before the object is returned, so the
        ' calculation does not start from a leftover total.
        math_system.exInfo.V_total = 0
        Return math_system
    End Function

    ''' <summary>
    ''' Replaces systemParam with the calculation output. After this call, properties such as Dmin,
    ''' Cu and HGL_o read the new values.
    ''' </summary>
    Public Sub fromMathObj(ByRef mathSystem As UDSMathStructures.UDSGlobalParam)
        systemParam = mathSystem
    End Sub
#End Region

#Region "Clone and Validate. Used for testing"
    ''' <summary>
    ''' Builds an independent system from source. The design parameters are copied through their
    ''' string properties, so each value is rounded to its display format. For example, a Dmin of
    ''' 1.234 is read as "1.23" and stored as 1.23. exInfo_Ss and IForm_A keep one decimal, IForm_B
    ''' keeps none and IForm_C keeps three.
    ''' </summary>
    Public Shared Function Clone(ByRef source As QUALEZASystem) As QUALEZASystem
        Dim tmpSystem As New QUALEZASystem
        Dim tmpLinks As Sewer_Connection.Sewer_Connection_Dictionary
        ' Collects upstream and downstream records while the elements are cloned.
        ' AssembleConnectionNetwork then turns them into parent and child links.
        tmpLinks = New Sewer_Connection.Sewer_Connection_Dictionary

        tmpSystem.ScaleMultiplier = source.ScaleMultiplier
        tmpSystem.PanFactor = source.PanFactor
        tmpSystem.BackgroundColor = source.BackgroundColor
        tmpSystem.Name = source.Name
        tmpSystem.Name = source.Name
        tmpSystem.Description = source.Description

        tmpSystem.HGL_o = source.HGL_o
        tmpSystem.MinBuriedFt = source.MinBuriedFt
        tmpSystem.Dmin = source.Dmin
        tmpSystem.Vmax = source.Vmax
        tmpSystem.Vmin = source.Vmin
        tmpSystem.Kd = source.Kd
        tmpSystem.Lmax_r = source.Lmax_r
        tmpSystem.Lmax_u = source.Lmax_u
        tmpSystem.Cu = source.Cu
        tmpSystem.ZENDELIXTc = source.ZENDELIXTc
        tmpSystem.exInfo_Wmin = source.exInfo_Wmin
        tmpSystem.exInfo_Ss = source.exInfo_Ss


        tmpSystem.IType = source.IType
        tmpSystem.retPd = source.retPd
        tmpSystem.IForm_P1 = source.IForm_P1
        tmpSystem.IForm_A = source.IForm_A
        tmpSystem.IForm_B = source.IForm_B
        tmpSystem.IForm_C = source.IForm_C
        tmpSystem.ITable_005 = source.ITable_005
        tmpSystem.ITable_010 = source.ITable_010
        tmpSystem.ITable_020 = source.ITable_020
        tmpSystem.ITable_030 = source.ITable_030
        tmpSystem.ITable_040 = source.ITable_040
        tmpSystem.ITable_060 = source.ITable_060
        tmpSystem.ITable_120 = source.ITable_120

        ' The loop variable is typed ManholeSewer, so every element of source must convert to
        ' ManholeSewer. Any other element type fails the conversion and throws.
        Dim tmpelem, tmpsewer, dwnsewer As ManholeSewer
        For Each tmpelem In source.Elements.Values
            ' The element's own Clone copies the element data. Its numbers are set after
            ' AddElement so the copy carries the same ManholeNumber and SewerNumber as the source,
            ' because the link records are keyed on them.
            tmpsewer = CType(tmpelem.Clone(), ManholeSewer)
            tmpSystem.Elements.AddElement(tmpsewer)
            tmpsewer.ManholeNumber = tmpelem.ManholeNumber
            tmpsewer.SewerNumber = tmpelem.SewerNumber
            ' Records the clone as the upstream end of its own sewer number, and below as the
            ' downstream end for each child's sewer number. A child may be enumerated later than
            ' its parent, so links are built only after every element has been added.
            tmpLinks.SetUpstream(tmpsewer.SewerNumber, tmpsewer)
            For Each dwnsewer In tmpelem.Children.Values
                tmpLinks.SetDownstream(dwnsewer.SewerNumber, tmpsewer)
            Next
        Next
        ' Rebuilds the connections between the cloned elements from the records gathered above.
        tmpSystem.AssembleConnectionNetwork(tmpLinks)
        Return tmpSystem
    End Function

    ''' <summary>
    ''' Compares a with b, treating b as the expected system and a as the one found. The scalar
    ''' fields are compared as formatted strings, so 1.231 and 1.234 both read "1.23" and count as
    ''' equal. The messages use their own labels; for example, an HGL_o difference is reported as
    ''' "TailwaterElev".
    ''' </summary>
    Public Shared Function valEquals(ByRef a As QUALEZASystem, ByRef b As QUALEZASystem) As String()
        Dim elemmsgs() As String
        ' Collects the messages in the order the checks run, and they are returned in that order.
        Dim exceptions As New Queue
        Dim logmsgs() As String = Nothing

        Dim msg As String
        Dim tmpa, tmpb As ManholeSewer
        Dim i As Integer
        If a.ScaleMultiplier <> b.ScaleMultiplier Then
            msg = "ScaleMultiplier Not Preserved, Expected: " + b.ScaleMultiplier.ToString() + ". Found: " + a.ScaleMultiplier.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.PanFactor <> b.PanFactor Then
            msg = "PanFactor Not Preserved, Expected: " + b.PanFactor.ToString() + ". Found: " + a.PanFactor.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        ' Colours are compared by their ARGB integer because Color equality also compares names. A
        ' named colour and an unnamed colour with the same components would otherwise differ.
        If a.BackgroundColor.ToArgb() <> b.BackgroundColor.ToArgb Then
            msg = "BackgroundColor.ToArgb Not Preserved, Expected: " + b.BackgroundColor.ToArgb().ToString() + ". Found: " + a.BackgroundColor.ToArgb().ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.Name <> b.Name Then
            msg = "Name Not Preserved, Expected: " + b.Name.ToString() + ". Found: " + a.Name.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.Description <> b.Description Then
            msg = "Description Not Preserved, Expected: " + b.Description.ToString() + ". Found: " + a.Description.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.HGL_o <> b.HGL_o Then
            msg = "TailwaterElev Not Preserved, Expected: " + b.HGL_o.ToString() + ". Found: " + a.HGL_o.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.MinBuriedFt <> b.MinBuriedFt Then
            msg = "Buried_depth Not Preserved, Expected: " + b.MinBuriedFt.ToString() + ". Found: " + a.MinBuriedFt.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.Dmin <> b.Dmin Then
            msg = "Min_Pipe_size Not Preserved, Expected: " + b.Dmin.ToString() + ". Found: " + a.Dmin.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.Vmax <> b.Vmax Then
            msg = "Max_velocity Not Preserved, Expected: " + b.Vmax.ToString() + ". Found: " + a.Vmax.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.Vmin <> b.Vmin Then
            msg = "Min_velocity Not Preserved, Expected: " + b.Vmin.ToString() + ". Found: " + a.Vmin.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.Kd <> b.Kd Then
            msg = "Max_DepthToSize Not Preserved, Expected: " + b.Kd.ToString() + ". Found: " + a.Kd.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.Lmax_r <> b.Lmax_r Then
            msg = "Rural_overland_dist Not Preserved, Expected: " + b.Lmax_r.ToString() + ". Found: " + a.Lmax_r.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.Lmax_u <> b.Lmax_u Then
            msg = "Urban_overland_dist Not Preserved, Expected: " + b.Lmax_u.ToString() + ". Found: " + a.Lmax_u.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.Cu <> b.Cu Then
            msg = "Min_Urban_C Not Preserved, Expected: " + b.Cu.ToString() + ". Found: " + a.Cu.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.ZENDELIXTc <> b.ZENDELIXTc Then
            msg = "Use_Denver_Specs Not Preserved, Expected: " + b.ZENDELIXTc.ToString() + ". Found: " + a.ZENDELIXTc.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.exInfo_Wmin <> b.exInfo_Wmin Then
            msg = "Min_trench Not Preserved, Expected: " + b.exInfo_Wmin.ToString() + ". Found: " + a.exInfo_Wmin.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.exInfo_Ss <> b.exInfo_Ss Then
            msg = "Trench_slope Not Preserved, Expected: " + b.exInfo_Ss.ToString() + ". Found: " + a.exInfo_Ss.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.IType <> b.IType Then
            msg = "Rainfall_Type Not Preserved, Expected: " + b.IType.ToString() + ". Found: " + a.IType.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.retPd <> b.retPd Then
            msg = "Rainfall_Period Not Preserved, Expected: " + b.retPd.ToString() + ". Found: " + a.retPd.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.IForm_P1 <> b.IForm_P1 Then
            msg = "Rainfall_Depth Not Preserved, Expected: " + b.IForm_P1.ToString() + ". Found: " + a.IForm_P1.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.IForm_A <> b.IForm_A Then
            msg = "A Not Preserved, Expected: " + b.IForm_A.ToString() + ". Found: " + a.IForm_A.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.IForm_B <> b.IForm_B Then
            msg = "B Not Preserved, Expected: " + b.IForm_B.ToString() + ". Found: " + a.IForm_B.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.IForm_C <> b.IForm_C Then
            msg = "C Not Preserved, Expected: " + b.IForm_C.ToString() + ". Found: " + a.IForm_C.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.ITable_005 <> b.ITable_005 Then
            msg = "Rainfall_005min Not Preserved, Expected: " + b.ITable_005.ToString() + ". Found: " + a.ITable_005.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.ITable_010 <> b.ITable_010 Then
            msg = "Rainfall_010min Not Preserved, Expected: " + b.ITable_010.ToString() + ". Found: " + a.ITable_010.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.ITable_020 <> b.ITable_020 Then
            msg = "Rainfall_020min Not Preserved, Expected: " + b.ITable_020.ToString() + ". Found: " + a.ITable_020.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.ITable_030 <> b.ITable_030 Then
            msg = "Rainfall_030min Not Preserved, Expected: " + b.ITable_030.ToString() + ". Found: " + a.ITable_030.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.ITable_040 <> b.ITable_040 Then
            msg = "Rainfall_040min Not Preserved, Expected: " + b.ITable_040.ToString() + ". Found: " + a.ITable_040.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.ITable_060 <> b.ITable_060 Then
            msg = "Rainfall_060min Not Preserved, Expected: " + b.ITable_060.ToString() + ". Found: " + a.ITable_060.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        If a.ITable_120 <> b.ITable_120 Then
            msg = "Rainfall_120min Not Preserved, Expected: " + b.ITable_120.ToString() + ". Found: " + a.ITable_120.ToString() + "."
            exceptions.Enqueue(msg)
        End If

        ' Elements are matched one by one only when the counts agree; otherwise only the count
        ' message is added. Each element of b is looked up in a by its ManholeNumber.
        If a.Elements.Count <> b.Elements.Count Then
            msg = "Number of Elements not preserved, Expected: " + b.Elements.Count.ToString() + ". Found: " + a.Elements.Count.ToString() + "."
            exceptions.Enqueue(msg)
        Else
            For Each tmpb In b.Elements.Values
                tmpa = a.find_element(ElementTypes.Manhole, tmpb.ManholeNumber)
                If tmpa Is Nothing Then
                    msg = "Element Not Found: " + tmpb.ManholeNumber.ToString() + " not found."
                    exceptions.Enqueue(msg)
                Else
                    ' The element-level comparison returns Nothing when it finds no differences.
                    ' Any messages it returns are appended after the system-level ones.
                    elemmsgs = tmpa.valEquals(CType(tmpb, TELRORIA.FSAGUIElement), False)
                    If elemmsgs Is Nothing Then
                        ' nothing, move along.
                    Else
                        For i = 0 To elemmsgs.Length - 1
                            exceptions.Enqueue(elemmsgs(i))
                        Next
                    End If
                End If
            Next
        End If

        ' Moves the queue into an array sized to fit. For example, three messages give ReDim(2)
        ' and indices 0 to 2. With no differences logmsgs stays Nothing, so callers must test for
        ' Nothing rather than for an empty array.
        If exceptions.Count > 0 Then
            ReDim logmsgs(exceptions.Count - 1)
            For i = 0 To (logmsgs.Length - 1)
                logmsgs(i) = exceptions.Dequeue.ToString
            Next
        End If

        Return logmsgs
    End Function
#End Region

#Region "Serialized Data Attributes"

    ''' <summary>
    ''' Hidden from property browsers. The collection is created on first read, so Get never returns
    ''' Nothing, even after Nothing has been assigned.
    ''' </summary>
    <Browsable(False)> _
    Public Property Profile_Data() As Serial_Collection(Of Profile)
        Get
            If m_profile_data Is Nothing Then m_profile_data = New Serial_Collection(Of Profile)
            Return m_profile_data
        End Get
        Set(ByVal Value As Serial_Collection(Of Profile))
            m_profile_data = Value
        End Set
    End Property

    ''' <summary>
    ''' Recomputes the hash on every read and asks QUALEZA_Constants.CheckHash whether it is
    ''' accepted. The result is Yes only if the check passes.
    ''' </summary>
    Public ReadOnly Property Valid_Model_Run() As YesNo
        Get
            If QUALEZA_Constants.CheckHash(computeHash()) Then
                Return YesNo.Yes
            Else
                Return YesNo.No
            End If
        End Get
    End Property
#End Region

#Region "Module Public Properties"

    ''' <summary>
    ''' Gets or sets the name of the system.
    ''' </summary>
    Public Overrides Property Name() As String
        Get
            ' RegionName holds the value: Get refreshes m_Name from RegionName each time, and Set
            ' writes both.
            m_Name = RegionName
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
            RegionName = m_Name
        End Set
    End Property
    ''' <summary>
    ''' Stored only in RegionDesc; there is no separate backing field.
    ''' </summary>
    Public Property Description() As String
        Get
            Return RegionDesc
        End Get
        Set(ByVal Value As String)
            RegionDesc = Value
        End Set
    End Property

    ''' <summary>
    ''' Derived from the element count, so a system with 5 elements reports 4 sewers and an empty
    ''' system reports -1.
    ''' </summary>
    Public ReadOnly Property Sewers() As Integer
        Get
            Return Manholes - 1
        End Get
    End Property

    Public ReadOnly Property Manholes() As Integer
        Get
            Return Elements.Count
        End Get
    End Property

    ''' <summary>
    ''' Stored as an ARGB integer. A named colour assigned here reads back as an unnamed colour with
    ''' the same components.
    ''' </summary>
    Public Property ElementColor() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(mElementcolor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mElementcolor = Value.ToArgb()
        End Set
    End Property
    Public Property ElementWeight() As Integer
        'Define Element weight
        Get
            Return mElementweight
        End Get
        Set(ByVal Value As Integer)
            ' Only weights from 1 to 49 are stored. Any other value is ignored without an error,
            ' and the previous weight is kept.
            If Value > 0 And Value < 50 Then
                mElementweight = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determines if the incoming elevations represent invert elevations or crown elevations in Data Structures.
    ''' </summary>
    Public Property ElevationType() As QUALEZASystem.ManholeSewer.ElevDatum
        Get
            ' Only CBOOL_TRUE maps to Invert, and any other stored value reads as Crown. The
            ' setter likewise writes CBOOL_TRUE only for Invert.
            If sewerParam.isInvert = UDSMathStructures.CBOOLStructure.CBOOL_TRUE Then
                Return ManholeSewer.ElevDatum.Invert
            Else
                Return ManholeSewer.ElevDatum.Crown
            End If
        End Get
        Set(ByVal Value As ManholeSewer.ElevDatum)
            If Value = QUALEZA.QUALEZASystem.ManholeSewer.ElevDatum.Invert Then
                sewerParam.isInvert = UDSMathStructures.CBOOLStructure.CBOOL_TRUE
            Else
                sewerParam.isInvert = UDSMathStructures.CBOOLStructure.CBOOL_FALSE
            End If
        End Set
    End Property

#Region "Model Properties and their values are stored in Sewer Dictionary"

    ''' <summary>
    ''' Backed by minBuriedDepth rather than by a systemParam field, but it follows the same text
    ''' rules as the properties below.
    ''' </summary>
    Public Property MinBuriedFt() As String
        Get
            If Double.IsNaN(minBuriedDepth) Then
                Return ""
            Else
                Return minBuriedDepth.ToString("0.00")
            End If
        End Get
        Set(ByVal value As String)
            ' Empty text, and also Nothing because VB compares Nothing equal to "", clears the
            ' value to NaN. Text that value.is_single accepts is parsed with Double.Parse in the
            ' current culture. Any other text, such as "abc", is ignored and the old value stays.
            If value = "" Then
                minBuriedDepth = Double.NaN
            ElseIf value.is_single Then
                minBuriedDepth = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same NaN and empty-text pattern as MinBuriedFt and shows two decimals, so a stored
    ''' 0.456 reads "0.46".
    ''' </summary>
    Public Property Cu() As String
        Get
            If Double.IsNaN(systemParam.C_u) Then
                Return ""
            Else
                Return systemParam.C_u.ToString("0.00")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.C_u = Double.NaN
            ElseIf value.is_single() Then
                systemParam.C_u = Double.Parse(value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Reads and writes systemParam.D_min, so the value goes to the calculation through getMathObj.
    ''' </summary>
    Public Property Dmin() As String
        Get
            If Double.IsNaN(systemParam.D_min) Then
                Return ""
            Else
                Return systemParam.D_min.ToString("0.00")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.D_min = Double.NaN
            ElseIf value.is_single() Then
                systemParam.D_min = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shows one decimal, unlike most of these properties. For example, 1.26 reads "1.3", and Clone
    ''' carries that rounded value.
    ''' </summary>
    Public Property exInfo_Ss() As String
        Get
            If Double.IsNaN(systemParam.exInfo.S_s) Then
                Return ""
            Else
                Return systemParam.exInfo.S_s.ToString("0.0")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.exInfo.S_s = Double.NaN
            ElseIf value.is_single() Then
                systemParam.exInfo.S_s = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shows two decimals, so a stored 2.005 may read "2.00" or "2.01" depending on how the double
    ''' holds it.
    ''' </summary>
    Public Property exInfo_Wmin() As String
        Get
            If Double.IsNaN(systemParam.exInfo.W_min) Then
                Return ""
            Else
                Return systemParam.exInfo.W_min.ToString("0.00")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.exInfo.W_min = Double.NaN
            ElseIf value.is_single() Then
                systemParam.exInfo.W_min = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' HGL_o is the value valEquals reports as "TailwaterElev".
    ''' </summary>
    Public Property HGL_o() As String
        Get
            If Double.IsNaN(systemParam.HGL_o) Then
                Return ""
            Else
                Return systemParam.HGL_o.ToString("0.00")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.HGL_o = Double.NaN
            ElseIf value.is_single Then
                systemParam.HGL_o = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' One decimal is shown, so 28.46 reads "28.5".
    ''' </summary>
    Public Property IForm_A() As String
        Get
            If Double.IsNaN(systemParam.I_Formula.A) Then
                Return ""
            Else
                Return systemParam.I_Formula.A.ToString("0.0")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.I_Formula.A = Double.NaN
            ElseIf value.is_single Then
                systemParam.I_Formula.A = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shown with no decimals. For example, 10.6 reads "11", and that rounded value is what Clone
    ''' copies and valEquals compares.
    ''' </summary>
    Public Property IForm_B() As String
        Get
            If Double.IsNaN(systemParam.I_Formula.B) Then
                Return ""
            Else
                Return systemParam.I_Formula.B.ToString("0")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.I_Formula.B = Double.NaN
            ElseIf value.is_single Then
                systemParam.I_Formula.B = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Three decimals are shown, so 0.7865 reads "0.787".
    ''' </summary>
    Public Property IForm_C() As String
        Get
            If Double.IsNaN(systemParam.I_Formula.C) Then
                Return ""
            Else
                Return systemParam.I_Formula.C.ToString("0.000")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.I_Formula.C = Double.NaN
            ElseIf value.is_single Then
                systemParam.I_Formula.C = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shown with two decimals, and valEquals reports it as "Rainfall_Depth".
    ''' </summary>
    Public Property IForm_P1() As String
        Get
            If Double.IsNaN(systemParam.I_Formula.P1) Then
                Return ""
            Else
                Return systemParam.I_Formula.P1.ToString("0.00")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.I_Formula.P1 = Double.NaN
            ElseIf value.is_single Then
                systemParam.I_Formula.P1 = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The rainfall table entries each use two decimals and the same empty-text rule. This one is
    ''' reported by valEquals as "Rainfall_005min".
    ''' </summary>
    Public Property ITable_005() As String
        Get
            If Double.IsNaN(systemParam.I_Table.I_005) Then
                Return ""
            Else
                Return systemParam.I_Table.I_005.ToString("0.00")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.I_Table.I_005 = Double.NaN
            ElseIf value.is_single Then
                systemParam.I_Table.I_005 = Double.Parse(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as ITable_005, and Clone copies it through this string property.
    ''' </summary>
    Public Property ITable_010() As String
        Get
            If Double.IsNaN(systemParam.I_Table.I_010) Then
                Return ""
            Else
                Return systemParam.I_Table.I_010.ToString("0.00")
            End If
        End Get
        Set(ByVal value As String)
            If value = "" Then
                systemParam.I_Table.I_010 = Double.NaN
            ElseIf value.is_single Then
                systemParam.I_Table.I_010 = Double.Parse(value)
            End If
        End Set
    End Property

#End Region
#End Region

End Class
