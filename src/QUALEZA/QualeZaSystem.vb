' Keeps a system's global, basin, manhole and sewer parameter sets together with its collection of
' ManholeSewer elements. The constructor fills in built-in defaults and then lets a saved defaults
' file replace them. SaveDefaults and LoadDefaults share one seven-item array whose order both
' depend on. computeHash folds the system values and each element's own hash into one MD5 digest.
' AssembleConnectionNetwork builds a parent/child tree from sewer links, find_element searches
' elements by number, and generate_graphics walks the tree from its roots to place drawing points.
Imports System.Windows.Forms
Imports System.IO
Imports Serial_Collections
Imports TELRORIA
Imports QUALEZA
Imports QUALEZA.UDSMathStructures
Imports System.Security.Cryptography
Imports System

<Serializable()>
<InheritElements(True)>
Partial Public Class QUALEZASystem
    Inherits TELRORIA.FSASystem
    Public RegionName As String
    Public RegionDesc As String
    Public mElementcolor As Integer
    Public mElementweight As Integer
    Public mElementDNS As Double
    Public minBuriedDepth As Double
    Public systemParam As UDSGlobalParam
    Public basinParam As UDSBasin
    Public manholeParam As UDSManhole
    Public sewerParam As UDSSewer

    Protected num_sewers As Integer = 0
    Protected num_manholes As Integer = 0
    Protected m_profile_data As Serial_Collection(Of Profile)
    Protected m_autocommit As Boolean = False
    Public is_loading As Boolean = False
    Public manhole_connections As system_relationship_data = Nothing

    'Creates the checksums to detect data corruptions
    Public Function computeHash() As Byte()
        Dim ms As System.IO.MemoryStream
        Dim binf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim m As System.Security.Cryptography.MD5
        Dim mb_buffer As Byte()
        Dim manhole As ManholeSewer

        ' Bytes go into the stream in a fixed order: minBuriedDepth, then systemParam, then each
        ' element's hash in the collection's enumeration order. The digest therefore changes if
        ' that order changes, even when the values stay the same. basinParam, manholeParam and
        ' sewerParam are not written into the stream here.
        binf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ms = New IO.MemoryStream()
        binf.Serialize(ms, minBuriedDepth)
        binf.Serialize(ms, systemParam)
        ' Every entry in Elements must be a ManholeSewer, because the loop variable casts each one
        ' to that type.
        For Each manhole In Me.Elements.Values
            mb_buffer = manhole.computeHash()
            ms.Write(mb_buffer, 0, mb_buffer.Length)
        Next

        mb_buffer = ms.ToArray()

        ' MD5 turns the whole concatenated buffer into a single 16-byte digest.
        m = MD5.Create()
        mb_buffer = m.ComputeHash(mb_buffer)

        Return mb_buffer

    End Function

    Public Sub New()
        MyBase.New()
        ' The element collection is created with this system as its owner before any other
        ' property is set.
        Me.m_Elements = New FSAGUIElementCollection(Me)
        Description = ""
        ElementColor = Color.Black
        ElementWeight = 2
        Profile_Data = New Serial_Collection(Of Profile)()
        Name = "New System"
        Description = "Default system"
        HGL_o = ""
        Cu = "0.2"
        Lmax_r = "500"
        Lmax_u = "300"
        Dmin = "18"
        Kd = "0.9"
        Vmax = "18"
        Vmin = "2"
        ZENDELIXTc = YesNo.Yes
        MinBuriedFt = "2.0"
        exInfo_Ss = "1"
        exInfo_Wmin = "2"
        IType = IntensityMethod.Formula
        IForm_P1 = ""
        retPd = ""
        IForm_A = "28.5"
        IForm_B = "10"
        IForm_C = "0.786"
        ITable_005 = ""
        ITable_010 = ""
        ITable_020 = ""
        ITable_030 = ""
        ITable_040 = ""
        ITable_060 = ""
        ITable_120 = ""
        ' Numeric inputs that have no value yet start as NaN, while given dimensions and flows
        ' start at zero.
        basinParam.A = Double.NaN
        basinParam.C = Double.NaN
        basinParam.C_5 = Double.NaN
        basinParam.L_o = Double.NaN
        basinParam.S_o = Double.NaN
        basinParam.L_f = Double.NaN
        basinParam.V_f = Double.NaN
        manholeParam.Z_e = Double.NaN
        sewerParam.crossSection = SewerType.CIRCULAR
        sewerParam.givenDims.H = 0.0
        sewerParam.givenDims.W = 0.0
        sewerParam.givenFlow.Q_local = 0.0
        sewerParam.givenFlow.Q_total = 0.0
        sewerParam.isInvert = CBOOLStructure.CBOOL_TRUE
        sewerParam.Z_u = Double.NaN
        sewerParam.L_s = Double.NaN
        sewerParam.S_s = Double.NaN
        sewerParam.K_b = Double.NaN
        sewerParam.K_m = Double.NaN
        sewerParam.n = Double.NaN
        ' A new system starts from the program's defaults file when the Defaults Wizard has left one.
        If File.Exists(DefaultsFile) Then LoadDefaults(DefaultsFile)
    End Sub

    ''' <summary>
    ''' The Defaults Wizard's file: the settings of the system's property page and the parameter
    ''' sets that ManholeSewer.ApplyDefaults hands to new elements, without the network, the name
    ''' or the description.
    ''' </summary>
    Public Shared ReadOnly DefaultsFile As String = Application.StartupPath & "\defaults.fsd"

    ''' <summary>
    ''' FileMode.Create overwrites any existing file. The array order here is the contract that
    ''' LoadDefaults reads by index, so the two methods must change together.
    ''' </summary>
    Public Sub SaveDefaults(ByVal FileName As String)
        Using fs As New FileStream(FileName, FileMode.Create)
            Call New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(fs, New Object() {mElementcolor, mElementweight, minBuriedDepth, systemParam, basinParam, manholeParam, sewerParam})
        End Using
    End Sub

    ''' <summary>
    ''' Reads items 0 to 6 by position. If the file has fewer items, the fields before the missing
    ''' index are already overwritten when the exception is thrown. A missing file fails when the
    ''' FileStream is opened.
    ''' </summary>
    Public Sub LoadDefaults(ByVal FileName As String)
        Dim d() As Object
        Using fs As New FileStream(FileName, FileMode.Open, FileAccess.Read)
            d = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(fs)
        End Using
        mElementcolor = d(0)
        mElementweight = d(1)
        minBuriedDepth = d(2)
        systemParam = d(3)
        basinParam = d(4)
        manholeParam = d(5)
        sewerParam = d(6)
    End Sub

    Public Overrides Function GetInputPrinter() As System.Type
        Return GetType(QUALEZA_InputPrinter)
    End Function
    ''' <summary>
    ''' For each link that has both ends, the upstream element becomes a child of the downstream
    ''' element and gets that element as its Parent. Elements with no downstream link end up as tree
    ''' roots, and links with either end missing are skipped.
    ''' </summary>
    Friend Sub AssembleConnectionNetwork(ByVal SewerLinks As Sewer_Connection.Sewer_Connection_Dictionary)
        If SewerLinks.Count = 0 Then Return
        Dim tmp_link As Sewer_Connection

        For Each tmp_link In SewerLinks.Links
            If Not tmp_link.Upstream Is Nothing And Not tmp_link.Downstream Is Nothing Then
                tmp_link.Downstream.Children.AddElement(tmp_link.Upstream)
                tmp_link.Upstream.Parent = tmp_link.Downstream
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scans in collection order and skips busy elements. For the Manhole type it returns the first
    ''' match on ManholeNumber, and for any other type the first match on SewerNumber. It returns
    ''' Nothing when nothing matches or the collection is empty.
    ''' </summary>
    Public Function find_element(ByVal tgt_type As ElementTypes, ByVal elem_num As Integer) As ManholeSewer
        Dim tmp_element As ManholeSewer = Nothing

        If Me.m_Elements.Count = 0 Then Return tmp_element

        For Each tmp_element In Me.m_Elements.Values()
            If Not tmp_element.is_busy Then
                If tgt_type = ElementTypes.Manhole Then
                    If tmp_element.ManholeNumber = elem_num Then Return tmp_element
                Else
                    If tmp_element.SewerNumber = elem_num Then Return tmp_element
                End If
            End If
        Next

        tmp_element = Nothing
        Return tmp_element
    End Function

    Public Sub generate_graphics()
        Dim tmp_element As FSAGUIElement
        ' tree_level starts at 50 and is passed ByRef through the recursion, so later roots are
        ' placed below every row used by earlier trees.
        Dim tree_level As Double = 50.0

        tmp_element = Nothing

        For Each tmp_element In Me.Elements.Values()
            If CType(tmp_element, IFSAGUIChild).Parent Is Nothing Then
                ' Every element must implement IFSAGUIChild and IFSAGUITwinPointObject for these
                ' casts to succeed.
                CType(tmp_element, IFSAGUITwinPointObject).ParentConnectPoint = New PointF(125, tree_level)
                CType(tmp_element, IFSAGUITwinPointObject).ChildConnectPoint = New PointF(250, tree_level)
                set_element_points(tmp_element, tree_level)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each child's ChildConnectPoint is its own ParentConnectPoint moved 125 to the right, at the
    ''' current level. Only leaves advance tree_level, by 50 each. Example: a root at 50 with two
    ''' leaf children puts the first child at y 50 and the level moves to 100, then the second child
    ''' at 100 and the level moves to 150, which is where the next root goes.
    ''' </summary>
    Private Sub set_element_points(ByRef tmp_element As FSAGUIElement, ByRef tree_level As Double)
        Dim twinElement As IFSAGUITwinPointObject
        Dim tmp_connect_point As PointF
        Dim tmp_child As FSAGUIElement

        tmp_connect_point = New PointF
        If CType(tmp_element, IFSAGUIParent).Children.Count = 0 Then
            tree_level += 50.0
        Else
            For Each tmp_child In CType(tmp_element, IFSAGUIParent).Children.Values()
                twinElement = tmp_child
                tmp_connect_point = twinElement.ParentConnectPoint
                tmp_connect_point.X += 125
                tmp_connect_point.Y = tree_level
                twinElement.ChildConnectPoint = tmp_connect_point
                set_element_points(tmp_child, tree_level)
            Next
        End If
    End Sub
End Class
