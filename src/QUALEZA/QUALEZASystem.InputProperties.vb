' Exposes the design parameters of a stormwater system, and those of each manhole-sewer pair, as
' grid properties backed by the systemParam, basin, manhole and sewer data blocks, converting
' between text and the stored doubles, shorts and flags. The nested ManholeSewer element assigns
' its manhole and sewer numbers lazily through find_available_ID. It checks their range and
' uniqueness only once it sits in a container, and it asks whether the first pair added to a
' system should become the outfall numbered 0. Box dimensions are held at twelve times the shown
' value, slopes are held as fractions but shown in percent, and both sewer elevations call
' resolveSlopeElevation on every read and write.
Imports System.Xml, System.Drawing.Drawing2D

Imports OpenPGrid
Imports Serial_Collections

Imports QUALEZA.UD_Functions
Imports QUALEZA.UDSMathStructures
Imports Microsoft.Win32

Partial Public Class QUALEZASystem : Inherits TELRORIA.FSASystem
#Region "System Variables"
    'Catch all variable for the UD_Sewers system.
    'ALL NEW PARAMETERS SHOULD BE PUT HERE SO THAT THE DEFAULTS DO NOT NEED TO BE REPEATED IN THE CODE.
    ''' <summary>
    ''' Every text property in this region follows one pattern. A NaN value shows as an empty
    ''' string, and an empty string stores NaN. Text that fails is_single is ignored, so the
    ''' previous value stays. Display rounds to the format shown, but the stored value keeps full
    ''' precision.
    ''' </summary>
    Public Property ITable_020() As String
        Get
            If Double.IsNaN(systemParam.I_Table.I_020) Then
                Return ""
            Else
                Return systemParam.I_Table.I_020.ToString("0.00")
            End If
        End Get
        Set(ByVal Value As String)
            ' In VB a Nothing string compares equal to "", so clearing the cell and assigning
            ' Nothing both store NaN.
            If Value = "" Then
                systemParam.I_Table.I_020 = Double.NaN
            ElseIf Value.is_single() Then
                ' Double.Parse is reached only after is_single accepts the text, so rejected input
                ' never gets as far as parsing.
                systemParam.I_Table.I_020 = Double.Parse(Value)
            End If
        End Set
    End Property
    Public Property ITable_030() As String
        Get
            If Double.IsNaN(systemParam.I_Table.I_030) Then
                Return ""
            Else
                Return systemParam.I_Table.I_030.ToString("0.00")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.I_Table.I_030 = Double.NaN
            ElseIf Value.is_single() Then
                systemParam.I_Table.I_030 = Double.Parse(Value)
            End If
        End Set
    End Property
    Public Property ITable_040() As String
        Get
            If Double.IsNaN(systemParam.I_Table.I_040) Then
                Return ""
            Else
                Return systemParam.I_Table.I_040.ToString("0.00")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.I_Table.I_040 = Double.NaN
            ElseIf Value.is_single() Then
                systemParam.I_Table.I_040 = Double.Parse(Value)
            End If
        End Set
    End Property
    Public Property ITable_060() As String
        Get
            If Double.IsNaN(systemParam.I_Table.I_060) Then
                Return ""
            Else
                Return systemParam.I_Table.I_060.ToString("0.00")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.I_Table.I_060 = Double.NaN
            ElseIf Value.is_single() Then
                systemParam.I_Table.I_060 = Double.Parse(Value)
            End If
        End Set
    End Property
    Public Property ITable_120() As String
        Get
            If Double.IsNaN(systemParam.I_Table.I_120) Then
                Return ""
            Else
                Return systemParam.I_Table.I_120.ToString("0.00")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.I_Table.I_120 = Double.NaN
            ElseIf Value.is_single() Then
                systemParam.I_Table.I_120 = Double.Parse(Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the text properties, the intensity method is stored and returned as the enum value
    ''' itself, with no blank state.
    ''' </summary>
    Public Property IType() As UDSMathStructures.IntensityMethod
        Get
            Return systemParam.I_Type
        End Get
        Set(ByVal Value As UDSMathStructures.IntensityMethod)
            systemParam.I_Type = Value
        End Set
    End Property
    Public Property Kd() As String
        Get
            If Double.IsNaN(systemParam.K_d) Then
                Return ""
            Else
                Return systemParam.K_d.ToString("0.00")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.K_d = Double.NaN
            ElseIf Value.is_single() Then
                systemParam.K_d = Double.Parse(Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Maximum lengths display with format "0", so a stored 152.6 shows as "153" while the
    ''' fractional part stays in systemParam.
    ''' </summary>
    Public Property Lmax_r() As String
        Get
            If Double.IsNaN(systemParam.Lmax_r) Then
                Return ""
            Else
                Return systemParam.Lmax_r.ToString("0")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.Lmax_r = Double.NaN
            ElseIf Value.is_single() Then
                systemParam.Lmax_r = Double.Parse(Value)
            End If
        End Set
    End Property
    Public Property Lmax_u() As String
        Get
            If Double.IsNaN(systemParam.Lmax_u) Then
                Return ""
            Else
                Return systemParam.Lmax_u.ToString("0")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.Lmax_u = Double.NaN
            ElseIf Value.is_single() Then
                systemParam.Lmax_u = Double.Parse(Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' A Short cannot hold NaN, so Short.MinValue stands for the blank value, both when it is read
    ''' and when it is cleared.
    ''' </summary>
    Public Property retPd() As String
        Get
            If systemParam.retPd = Short.MinValue Then
                Return ""
            Else
                Return systemParam.retPd.ToString("0")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.retPd = Short.MinValue
            ElseIf Value.is_single() Then
                ' Text that passes is_single must still parse as a Short. If TryParse fails, for
                ' example on a value above 32767, retPd keeps its previous value.
                Dim parsedRetPd As Short
                If Short.TryParse(Value, parsedRetPd) Then systemParam.retPd = parsedRetPd
            End If
        End Set
    End Property
    Public Property ZENDELIXTc() As YesNo
        Get
            ' Only CBOOL_TRUE reads as Yes; any other stored flag value, not just CBOOL_FALSE,
            ' reads as No.
            If systemParam.tc_override = CBOOLStructure.CBOOL_TRUE Then
                Return YesNo.Yes
            Else
                Return YesNo.No
            End If
        End Get
        Set(ByVal Value As YesNo)
            ' Any YesNo value other than Yes stores CBOOL_FALSE.
            If Value = YesNo.Yes Then
                systemParam.tc_override = CBOOLStructure.CBOOL_TRUE
            Else
                systemParam.tc_override = CBOOLStructure.CBOOL_FALSE
            End If
        End Set
    End Property
    Public Property Vmax() As String
        Get
            If Double.IsNaN(systemParam.V_max) Then
                Return ""
            Else
                ' Velocities show one decimal ("0.0"), where the intensity table and Kd use two.
                Return systemParam.V_max.ToString("0.0")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.V_max = Double.NaN
            ElseIf Value.is_single() Then
                systemParam.V_max = Double.Parse(Value)
            End If
        End Set
    End Property
    Public Property Vmin() As String
        Get
            If Double.IsNaN(systemParam.V_min) Then
                Return ""
            Else
                Return systemParam.V_min.ToString("0.0")
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                systemParam.V_min = Double.NaN
            ElseIf Value.is_single() Then
                systemParam.V_min = Double.Parse(Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The ReadOnly attribute only stops editing in the property grid; code can still assign
    ''' V_total through this setter.
    ''' </summary>
    <System.ComponentModel.ReadOnly(True)> _
    Public Property exInfo_Vol() As Double
        Get
            Return systemParam.exInfo.V_total
        End Get
        Set(ByVal Value As Double)
            systemParam.exInfo.V_total = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The element that allows the stormwater system to connect to each other.  Location serves as input and 
    ''' output.  MUST have a location to be placed correctly.
    ''' To work properly on the Network.
    ''' </summary>
    ''' <remarks>Must include a location to be placed correctly on the Network.</remarks>
    <System.Serializable()> Partial Public Class ManholeSewer : Inherits TELRORIA.LineElement

#Region "Variables"

        ''' <summary>
        ''' Free text kept with the pair. The Container setter writes "FINAL SYSTEM OUTFALL" here
        ''' when the user accepts the outfall prompt.
        ''' </summary>
        Protected m_notes As String = ""
        ''' <summary>
        ''' Read and written only through is_busy.
        ''' </summary>
        Protected busy As Boolean = False
        ''' <summary>
        ''' Print and Save flags both default to True for a new pair.
        ''' </summary>
        Protected m_print As Boolean = True
        Protected m_save As Boolean = True


        'Catch all variable for the manhole->sewer pair.
        Protected currElevMethod As ElevMethod
        ''' <summary>
        ''' Downstream elevation is kept here rather than in the sewer block, and a new pair starts
        ''' with NaN.
        ''' </summary>
        Protected m_DNSElev As Double
        ''' <summary>
        ''' -1 means no number has been assigned yet. The ManholeNumber and SewerNumber getters
        ''' replace any negative value with find_available_ID on first read.
        ''' </summary>
        Protected my_ManholeNumber As Short
        Protected my_SewerNumber As Short
        ''' <summary>
        ''' Data blocks that the properties below read and write. Manhole_I and Manhole_Tc are
        ''' stored in basin, not in manhole.
        ''' </summary>
        Protected basin As UDSBasin
        Protected manhole As UDSManhole
        Protected sewer As UDSSewer
        Protected exInfo As SwrExcavationInfo
        ''' <summary>
        ''' Shared by every pair and created on the first AssociatedIcon request.
        ''' </summary>
        Private Shared m_associatedIcon As Icon

#End Region

        ''' <summary>
        ''' Runs once, before the type is first used. It loads four icons embedded as resources
        ''' scoped to QUALEZASystem and keeps bitmap copies in the shared ManholeIcon,
        ''' SelManholeIcon, OutfallIcon and SelOutfallIcon members. A missing resource makes the
        ''' Icon constructor fail, so the failure surfaces as a type initialization error for the
        ''' class.
        ''' </summary>
        Shared Sub New()
            Dim manh As New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(GetType(QUALEZASystem), "manhl.ico"))
            ManholeIcon = manh.ToBitmap()
            Dim selManh As New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(GetType(QUALEZASystem), "manhl_sel.ico"))
            SelManholeIcon = selManh.ToBitmap()

            Dim outf As New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(GetType(QUALEZASystem), "Outfall.ico"))
            OutfallIcon = outf.ToBitmap()
            Dim selOutf As New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(GetType(QUALEZASystem), "Outfall_sel.ico"))
            SelOutfallIcon = selOutf.ToBitmap()

        End Sub


        ''' <summary>
        ''' A new pair starts with invert elevations, the upstream point-slope method, a blank
        ''' downstream elevation and unassigned numbers. The numbers are not allocated here; each is
        ''' allocated on its first read.
        ''' </summary>
        Public Sub New()
            sewer.isInvert = CBOOLStructure.CBOOL_TRUE
            currElevMethod = ElevMethod.UPSPointSlope

            m_DNSElev = Double.NaN
            my_ManholeNumber = -1
            my_SewerNumber = -1

        End Sub

#Region "Name and Numbering"

        <ComponentModel.Browsable(False)> Public Overrides ReadOnly Property FriendlyName() As String
            Get
                ' A pair not yet placed in a system gets a generic label. Once it has a container,
                ' the reads of ManholeNumber and SewerNumber below may allocate IDs.
                If Me.Container Is Nothing Then Return "Manhole Sewer Pair"
                ' Sewer number 0 marks the final outfall, so its manhole number is left out. Sewer
                ' 0 gives "OUTFALL ", while manhole 4 with sewer 9 gives "MH 4 SWR 9 - ".
                If Me.SewerNumber = 0 Then Return "OUTFALL "
                Return "MH " & Me.ManholeNumber.ToString & " SWR " & Me.SewerNumber.ToString & " - "
            End Get
        End Property

        <ComponentModel.Category("A-Name"), TELRORIA.MustRedrawOnChange(), _
        ComponentModel.MergableProperty(True), ComponentModel.Browsable(True), _
        ComponentModel.Description("Name displayed on the GUI")> _
        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal Value As String)
                ' A blank or Nothing name regenerates the default from the numbers. Manhole 4 and
                ' sewer 9 give "MH 4 SWR 9", without the " - " that FriendlyName appends; reading
                ' the numbers here may allocate them.
                If Value = "" Or Value Is Nothing Then
                    m_Name = "MH " & Me.ManholeNumber.ToString & " SWR " & Me.SewerNumber.ToString
                Else
                    m_Name = Value
                End If
            End Set
        End Property

        <ComponentModel.Category("A-Name"), TELRORIA.MustRedrawOnChange(), _
        ComponentModel.Description("Manhole Element Number"), _
        ComponentModel.Browsable(True), ComponentModel.MergableProperty(False)> Public Property ManholeNumber() As Short
            Get
                ' Lazy allocation: the first read of a pair whose number is still -1 asks
                ' find_available_ID for a free manhole ID and keeps it, so this getter can change
                ' state.
                If my_ManholeNumber < 0 Then my_ManholeNumber = find_available_ID(ElementTypes.Manhole)
                Return my_ManholeNumber
            End Get
            Set(ByVal Value As Short)

                ' Without a container, any value is stored unchecked; a negative one is then
                ' replaced by a fresh ID on the next read. Range and uniqueness are enforced only
                ' once the pair belongs to a system.
                If Me.Container IsNot Nothing Then

                    'Allow this value to be 0 for the next check.
                    If Value < 0 Or Value > QUALEZA_Constants.MaxManholeID Then
                        Value = find_available_ID(ElementTypes.Manhole)
                        Throw New ArgumentException("Manhole Number must be Between 0 and " & QUALEZA_Constants.MaxManholeID.ToString)
                    End If

                    ' The number 0 is inside the allowed range, so the outfall can take it. A
                    ' number that find_element already reports in the system is rejected with an
                    ' ArgumentException.
                    If CType(Container, QUALEZASystem).find_element(ElementTypes.Manhole, Value) IsNot Nothing Then
                        Dim usedManholeNumber As Short = Value
                        Value = find_available_ID(ElementTypes.Manhole)
                        Throw New ArgumentException("There is already a manhole " & usedManholeNumber.ToString)
                    End If

                End If

                ' Reached only when no exception was thrown, so a rejected value leaves
                ' my_ManholeNumber unchanged.
                my_ManholeNumber = Value

            End Set
        End Property

        <ComponentModel.MergableProperty(False), ComponentModel.Browsable(True), ComponentModel.Description("Downstream Sewer Number"), ComponentModel.Category("A-Name"), TELRORIA.MustRedrawOnChange()> Public Property SewerNumber() As Short
            Get
                ' Same lazy allocation as ManholeNumber, drawing from the sewer ID pool instead.
                If my_SewerNumber < 0 Then my_SewerNumber = find_available_ID(ElementTypes.Sewer)
                Return my_SewerNumber
            End Get
            Set(ByVal Value As Short)

                ' These checks mirror ManholeNumber but use MaxSewerID as the bound. Both setters
                ' can throw, so callers such as the Container setter may receive an
                ' ArgumentException.
                If Me.Container IsNot Nothing Then

                    'Allow this value to be 0 for the next check.
                    If Value < 0 Or Value > QUALEZA_Constants.MaxSewerID Then
                        Value = find_available_ID(ElementTypes.Sewer)
                        Throw New ArgumentException("Sewer Number must be Between 0 and " & QUALEZA_Constants.MaxSewerID.ToString)

                    End If

                    If CType(Container, QUALEZASystem).find_element(ElementTypes.Sewer, Value) IsNot Nothing Then
                        Dim usedSewerNumber As Short = Value
                        Value = find_available_ID(ElementTypes.Sewer)
                        Throw New ArgumentException("There is already a sewer " & usedSewerNumber.ToString)
                    End If

                End If

                ' Rejected values never reach this assignment, so my_SewerNumber keeps its old
                ' number after an exception.
                my_SewerNumber = Value
            End Set
        End Property

#End Region

        <ComponentModel.Browsable(False)> Public Overrides Property Container() As TELRORIA.FSASystem
            Get
                Return MyBase.Container
            End Get
            Set(ByVal Value As TELRORIA.FSASystem)
                ' The base container is assigned first so that later calls here, including the
                ' number setters, see it and run their validation against the system.
                MyBase.Container = Value

                If MyBase.Container Is Nothing Then Exit Property
                ' Only QUALEZASystem containers trigger the outfall prompt and element styling;
                ' any other container just holds the reference.
                If Not GetType(QUALEZASystem).IsAssignableFrom(MyBase.Container.GetType) Then Exit Property

                Dim parentSystem = CType(Container, QUALEZASystem)

                ' The prompt appears only when the system holds exactly one element, that element
                ' is this pair, and is_loading is False, so no dialog interrupts a load.
                If parentSystem.Elements.Count = 1 And Not parentSystem.is_loading Then
                    If parentSystem.Elements.Contains(Me.Key) Then
                        If MsgBox("Would you like this sewer to be the Final System Outfall? To ensure combatibility with previous versions, each QualeZa system requires a " & _
                           "Final System Outfall identified by sewer number 0. The only value used in the Final System Outfall is the Ground Elevation under the Manhole section of the property grid. " & _
                           "It is not necessary to enter any other information.", MsgBoxStyle.YesNo, "First Sewer") = MsgBoxResult.Yes Then
                            ' The sewer number is set before the manhole number. Each setter
                            ' validates against the system and throws if find_element already
                            ' reports an element numbered 0.
                            Me.SewerNumber = CShort(0)
                            Me.ManholeNumber = CShort(0)
                            Me.Notes = "FINAL SYSTEM OUTFALL"
                        End If
                    End If
                End If

                ' Styling is copied from the system each time the container is set. LineWeight
                ' ignores weights outside 1 to 50, so such a system weight leaves the pair's
                ' current weight in place.
                MyBase.Color = parentSystem.ElementColor
                Me.LineWeight = parentSystem.ElementWeight

            End Set
        End Property
        <ComponentModel.Browsable(False)> Public Property is_busy() As Boolean
            'This is in a 'unready condition.  This flags whether the system is ready.
            Get
                Return busy
            End Get
            Set(ByVal Value As Boolean)
                busy = Value
            End Set
        End Property
        <ComponentModel.Browsable(False)> Public Overrides ReadOnly Property AssociatedIcon() As Icon
            Get
                ' The icon wraps a handle from ManholeIcon.GetHicon and is built once for all
                ' pairs. Each call returns a clone, so every caller gets a copy separate from the
                ' cached icon.
                If m_associatedIcon Is Nothing Then m_associatedIcon = Icon.FromHandle(ManholeIcon.GetHicon)
                Return CType(m_associatedIcon.Clone(), Icon)
            End Get
        End Property
        <ComponentModel.Browsable(False)> Protected Overrides ReadOnly Property DashType() As Drawing.Drawing2D.DashStyle
            Get
                ' The line style shows the cross-section on the drawing: box is dashed, ellipse is
                ' dash-dot, circular is solid, and any other value is dotted.
                If sewer.crossSection = SewerType.BOX Then
                    Return Drawing2D.DashStyle.Dash
                ElseIf sewer.crossSection = SewerType.ELLIPSE Then
                    Return Drawing2D.DashStyle.DashDot
                ElseIf sewer.crossSection = SewerType.CIRCULAR Then
                    Return Drawing2D.DashStyle.Solid
                Else
                    Return Drawing2D.DashStyle.Dot
                End If
            End Get
        End Property


#Region "Export Options"

        Public Property Notes() As String
            Get
                Return m_notes
            End Get
            Set(ByVal Value As String)
                m_notes = Value
            End Set
        End Property
        Public Property LineWeight() As Integer
            Get
                Return m_line_weight
            End Get
            Set(ByVal Value As Integer)
                ' Values from 1 to 50 are accepted. Zero, negatives and anything above 50 are
                ' ignored silently, so the previous weight remains.
                If 0 < Value And Value <= 50 Then
                    m_line_weight = Value
                End If
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> Public Property Save() As Boolean
            Get
                Return m_save
            End Get
            Set(ByVal Value As Boolean)
                m_save = Value
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> Public Property Print() As Boolean
            Get
                Return m_print
            End Get
            Set(ByVal Value As Boolean)
                m_print = Value
            End Set
        End Property

#End Region
#Region "Properties"

        Public Property Sewer_ElevType() As ElevDatum
            Get
                ' isInvert holds the datum as a flag: CBOOL_TRUE reads as invert and any other
                ' value reads as crown.
                If sewer.isInvert = CBOOLStructure.CBOOL_TRUE Then Return ElevDatum.Invert Else Return ElevDatum.Crown
            End Get
            Set(ByVal Value As ElevDatum)
                ' Any datum other than Invert is stored as crown.
                If Value = ElevDatum.Invert Then
                    sewer.isInvert = CBOOLStructure.CBOOL_TRUE
                Else
                    sewer.isInvert = CBOOLStructure.CBOOL_FALSE
                End If
            End Set
        End Property
        Public Property Sewer_ElevResolveType() As ElevMethod
            Get
                ' Only the stored choice is read or written here; a new pair starts at
                ' UPSPointSlope.
                Return currElevMethod
            End Get
            Set(ByVal Value As ElevMethod)
                currElevMethod = Value
            End Set
        End Property


        Public Property Basin_A() As String
            Get
                If Double.IsNaN(basin.A) Then
                    Return ""
                Else
                    ' Area is shown to three decimals, one more than the runoff coefficients
                    ' below.
                    Return basin.A.ToString("0.000")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    basin.A = Double.NaN
                ElseIf Value.is_single() Then
                    basin.A = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Basin_C() As String
            Get
                If Double.IsNaN(basin.C) Then
                    Return ""
                Else
                    Return basin.C.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    basin.C = Double.NaN
                ElseIf Value.is_single() Then
                    basin.C = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Basin_C5() As String
            Get
                If Double.IsNaN(basin.C_5) Then
                    Return ""
                Else
                    Return basin.C_5.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    basin.C_5 = Double.NaN
                ElseIf Value.is_single() Then
                    basin.C_5 = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Basin_Lf() As String
            Get
                If Double.IsNaN(basin.L_f) Then
                    Return ""
                Else
                    ' Lengths display as whole numbers, keeping any fraction in storage.
                    Return basin.L_f.ToString("0")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    basin.L_f = Double.NaN
                ElseIf Value.is_single() Then
                    basin.L_f = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Basin_Lo() As String
            Get
                If Double.IsNaN(basin.L_o) Then
                    Return ""
                Else
                    Return basin.L_o.ToString("0")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    basin.L_o = Double.NaN
                ElseIf Value.is_single() Then
                    basin.L_o = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Basin_So() As String
            Get
                If Double.IsNaN(basin.S_o) Then
                    Return ""
                Else
                    ' Slope is stored as a fraction but shown and entered as a percentage:
                    ' entering "2.5" stores 0.025, which displays again as "2.5".
                    Return (basin.S_o * 100).ToString("0.0")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    basin.S_o = Double.NaN
                ElseIf Value.is_single() Then
                    basin.S_o = Double.Parse(Value) / 100
                End If
            End Set
        End Property
        ''' <summary>
        ''' The Editor attribute lets the grid open VelocityEditor for this value. The value it
        ''' produces still passes through the same blank and is_single checks in the setter.
        ''' </summary>
        <ComponentModel.Editor(GetType(CustomUIs.VelocityEditor), GetType(Drawing.Design.UITypeEditor))> Public Property Basin_Vf() As String
            Get
                If Double.IsNaN(basin.V_f) Then
                    Return ""
                Else
                    Return basin.V_f.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    basin.V_f = Double.NaN
                ElseIf Value.is_single() Then
                    basin.V_f = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Manhole_Zu() As String
            Get
                ' The grid's manhole elevation is stored in Z_e.
                If Double.IsNaN(manhole.Z_e) Then
                    Return ""
                Else
                    Return manhole.Z_e.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    manhole.Z_e = Double.NaN
                ElseIf Value.is_single() Then
                    manhole.Z_e = Double.Parse(Value)
                End If
            End Set
        End Property
        ''' <summary>
        ''' The bend and lateral loss values each get their own grid editor, but they store text the
        ''' same way as the other sewer fields.
        ''' </summary>
        <ComponentModel.Editor(GetType(CustomUIs.BendEditor), GetType(Drawing.Design.UITypeEditor))> Public Property Sewer_Kb() As String
            Get
                If Double.IsNaN(sewer.K_b) Then
                    Return ""
                Else
                    Return sewer.K_b.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    sewer.K_b = Double.NaN
                ElseIf Value.is_single() Then
                    sewer.K_b = Double.Parse(Value)
                End If
            End Set
        End Property
        <ComponentModel.Editor(GetType(CustomUIs.LateralEditor), GetType(Drawing.Design.UITypeEditor))> Public Property Sewer_Km() As String
            Get
                If Double.IsNaN(sewer.K_m) Then
                    Return ""
                Else
                    Return sewer.K_m.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    sewer.K_m = Double.NaN
                ElseIf Value.is_single() Then
                    sewer.K_m = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Sewer_Ls() As String
            Get
                If Double.IsNaN(sewer.L_s) Then
                    Return ""
                Else
                    Return sewer.L_s.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    sewer.L_s = Double.NaN
                ElseIf Value.is_single() Then
                    sewer.L_s = Double.Parse(Value)
                End If
            End Set
        End Property
        <ComponentModel.Editor(GetType(CustomUIs.ManningsEditor), GetType(Drawing.Design.UITypeEditor))> Public Property Sewer_N() As String
            Get
                If Double.IsNaN(sewer.n) Then
                    Return ""
                Else
                    ' n is shown to three decimals, one more than the loss coefficients.
                    Return sewer.n.ToString("0.000")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    sewer.n = Double.NaN
                ElseIf Value.is_single() Then
                    sewer.n = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Sewer_Qtotal() As String
            Get
                ' Given flows hold the entered values; the calculated ones sit in calcFlow and are
                ' exposed by Sewer_Calc_Qtotal and Sewer_Calc_Qlocal.
                If Double.IsNaN(sewer.givenFlow.Q_total) Then
                    Return ""
                Else
                    Return sewer.givenFlow.Q_total.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    sewer.givenFlow.Q_total = Double.NaN
                ElseIf Value.is_single() Then
                    sewer.givenFlow.Q_total = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Sewer_Qlocal() As String
            Get
                If Double.IsNaN(sewer.givenFlow.Q_local) Then
                    Return ""
                Else
                    Return sewer.givenFlow.Q_local.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    sewer.givenFlow.Q_local = Double.NaN
                ElseIf Value.is_single() Then
                    sewer.givenFlow.Q_local = Double.Parse(Value)
                End If
            End Set
        End Property
        Public Property Sewer_Rise() As String
            Get
                If Double.IsNaN(sewer.givenDims.H) Then
                    Return ""
                Else
                    ' For a box, the stored height is twelve times the shown one: entering "3"
                    ' stores 36 and reads back "3.00". The scale follows Sewer_Type at each get or
                    ' set, so changing the type later does not rescale the stored value, and a box
                    ' height of 36 then reads "36.00".
                    If Sewer_Type = SewerType.BOX Then Return (sewer.givenDims.H / 12).ToString("0.00")
                    Return sewer.givenDims.H.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    sewer.givenDims.H = Double.NaN
                    ' A circular section has one size. Clearing the rise also clears the span, and
                    ' setting the rise copies the same value into W.
                    If Sewer_Type = SewerType.CIRCULAR Then sewer.givenDims.W = Double.NaN
                ElseIf Value.is_single() Then
                    If Sewer_Type = SewerType.BOX Then
                        sewer.givenDims.H = Double.Parse(Value) * 12
                    Else 'ELLIPSE or CIRCULAR
                        sewer.givenDims.H = Double.Parse(Value)
                        If Sewer_Type = SewerType.CIRCULAR Then sewer.givenDims.W = Double.Parse(Value)
                    End If
                End If
            End Set
        End Property
        Public Property Sewer_Span() As String
            Get
                If Double.IsNaN(sewer.givenDims.W) Then
                    Return ""
                Else
                    If Sewer_Type = SewerType.BOX Then Return (sewer.givenDims.W / 12).ToString("0.00")
                    Return sewer.givenDims.W.ToString("0.00")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    sewer.givenDims.W = Double.NaN
                ElseIf Value.is_single() Then
                    ' Boxes use the same twelve-times scaling as Sewer_Rise. Unlike the rise,
                    ' entering a span never changes the height, even for a circular section.
                    If Sewer_Type = SewerType.BOX Then
                        sewer.givenDims.W = Double.Parse(Value) * 12
                    Else 'ELLIPSE
                        sewer.givenDims.W = Double.Parse(Value)
                    End If
                End If
            End Set
        End Property
        Public Property Sewer_Ss() As String
            Get
                If Double.IsNaN(sewer.S_s) Then
                    Return ""
                Else
                    ' Sewer slope uses the same percent convention as Basin_So: entering "1.2"
                    ' stores 0.012.
                    Return (sewer.S_s * 100).ToString("0.0")
                End If
            End Get
            Set(ByVal Value As String)
                If Value = "" Then
                    sewer.S_s = Double.NaN
                ElseIf Value.is_single() Then
                    sewer.S_s = Double.Parse(Value) / 100
                End If
            End Set
        End Property
        Public Property Sewer_Type() As SewerType
            Get
                Return sewer.crossSection
            End Get
            Set(ByVal Value As SewerType)

                ' Only the type changes here. Stored dimensions keep their numbers, and the rise,
                ' span and calculated-size properties read them under the new type's scaling.
                sewer.crossSection = Value
            End Set
        End Property

        Public Property Sewer_Zu() As String
            Get
                ' Reading calls resolveSlopeElevation first, so the returned Z_u reflects its
                ' result for the current data, not only the last value typed.
                resolveSlopeElevation()
                If Double.IsNaN(sewer.Z_u) Then Return ""
                Return sewer.Z_u.ToString("0.00")

            End Get
            Set(ByVal Value As String)

                If Value = "" Then
                    sewer.Z_u = Double.NaN
                ElseIf Value.is_single() Then
                    sewer.Z_u = Double.Parse(Value)
                End If
                ' Resolution runs after storing, so it sees the new value, including a cleared
                ' NaN.
                resolveSlopeElevation()
            End Set
        End Property
        Public Property Sewer_Zd() As String
            Get
                resolveSlopeElevation()
                ' Downstream elevation comes from m_DNSElev rather than the sewer block, and it is
                ' resolved the same way before being shown.
                If Double.IsNaN(m_DNSElev) Then Return ""
                Return m_DNSElev.ToString("0.00")

            End Get
            Set(ByVal Value As String)

                If Value = "" Then
                    m_DNSElev = Double.NaN
                ElseIf Value.is_single() Then
                    m_DNSElev = Double.Parse(Value)
                End If
                resolveSlopeElevation()
            End Set
        End Property

        ''' <summary>
        ''' Although read-only in the grid, each of these outputs can still be set from code, which
        ''' writes directly into basin or sewer.
        ''' </summary>
        <System.ComponentModel.ReadOnly(True)> Public Property Basin_I() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _) 
            Get
                Return basin.I_basin
            End Get
            Set(ByVal Value As Double)
                basin.I_basin = Value
            End Set
        End Property
        <System.ComponentModel.ReadOnly(True)> Public Property Basin_Tc() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _)
            Get
                Return basin.Tc_basin
            End Get
            Set(ByVal Value As Double)
                basin.Tc_basin = Value
            End Set
        End Property
        <System.ComponentModel.ReadOnly(True)> Public Property Basin_Tf() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _)
            Get
                Return basin.Tf_basin
            End Get
            Set(ByVal Value As Double)
                basin.Tf_basin = Value
            End Set
        End Property
        <System.ComponentModel.ReadOnly(True)> Public Property Basin_To() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _)
            Get
                Return basin.To_basin
            End Get
            Set(ByVal Value As Double)
                basin.To_basin = Value
            End Set
        End Property
        <System.ComponentModel.ReadOnly(True)> Public Property Manhole_I() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _)
            Get
                ' Manhole intensity and time values are kept in the basin block, next to the
                ' basin's own values.
                Return basin.I_manhole
            End Get
            Set(ByVal Value As Double)
                basin.I_manhole = Value
            End Set
        End Property
        <System.ComponentModel.ReadOnly(True)> Public Property Manhole_Tc() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _)
            Get
                Return basin.Tc_manhole
            End Get
            Set(ByVal Value As Double)
                basin.Tc_manhole = Value
            End Set
        End Property
        ''' <summary>
        ''' Setting the calculated flows touches only calcFlow, leaving givenFlow as entered.
        ''' </summary>
        <System.ComponentModel.ReadOnly(True)> Public Property Sewer_Calc_Qlocal() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _)
            Get
                Return sewer.calcFlow.Q_local
            End Get
            Set(ByVal Value As Double)
                sewer.calcFlow.Q_local = Value
            End Set
        End Property
        <System.ComponentModel.ReadOnly(True)> Public Property Sewer_Calc_Qtotal() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _)
            Get
                Return sewer.calcFlow.Q_total
            End Get
            Set(ByVal Value As Double)
                sewer.calcFlow.Q_total = Value
            End Set
        End Property
        <System.ComponentModel.ReadOnly(True)> Public Property Sewer_CalcH() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _)
            Get
                ' Calculated box sizes use the same twelve-times storage as the given ones: a
                ' stored calcDims.H of 48 returns 4.
                If Sewer_Type = SewerType.BOX Then
                    Return sewer.calcDims.H / 12
                Else 'ELLIPSE or CIRCULAR
                    Return sewer.calcDims.H
                End If
            End Get
            Set(ByVal Value As Double)
                If Sewer_Type = SewerType.BOX Then
                    sewer.calcDims.H = Value * 12
                Else 'ELLIPSE or CIRCULAR
                    sewer.calcDims.H = Value
                End If
            End Set
        End Property
        <System.ComponentModel.ReadOnly(True)> Public Property Sewer_CalcW() As Double
            'This ouput is read only in the properties grid (System.ComponentModel.ReadOnly(True)> _)
            Get
                If Sewer_Type = SewerType.BOX Then
                    Return sewer.calcDims.W / 12
                Else 'ELLIPSE or CIRCULAR
                    Return sewer.calcDims.W
                End If
            End Get
            Set(ByVal Value As Double)
                ' Setting a box width multiplies by 12 before storing, the inverse of the getter,
                ' so setting 4 and reading back returns 4.
                If Sewer_Type = SewerType.BOX Then
                    sewer.calcDims.W = Value * 12
                Else 'ELLIPSE or CIRCULAR
                    sewer.calcDims.W = Value
                End If
            End Set
        End Property


#End Region
    End Class

End Class
