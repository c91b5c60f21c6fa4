' Shared program-wide settings: size limits, rainfall and layout constants, and min/max bounds for
' input values. Two boolean arrays hold save/load block options and report options, indexed by the
' blk_option_index and rpt_option_index enums through indexed properties. Whole-array properties
' let callers swap a whole set only when its length matches. A stored MD5 digest can be set with
' ChangeHash and compared with CheckHash, while ComputeHash2 produces a digest from the
' binary-serialized form of any object.
Imports System.IO
Imports TELRORIA
Imports Serial_Collections
Public Module QUALEZA_Constants
    Public Const MaxNumberOfSewers As Integer = 100
    Public Const MaxNumberOfManholes As Integer = 100
    Public Const MaxNumberOfChildren As Integer = 4

    ''' <summary>
    ''' With both bounds set to 1, a system must have exactly one root node.
    ''' </summary>
    Public Const max_root_nodes As Integer = 1
    Public Const min_root_nodes As Integer = 1
    Public Const MaxSewerID As Integer = 10000
    Public Const MaxManholeID As Integer = 10000
    Public Const rainfallA As Single = 28.5
    Public Const rainfallB As Single = 10
    Public Const rainfallC As Single = 0.786
    '--------------------------------------------------------------------------------------------------------------------------------------------
    'Position Constants
    '--------------------------------------------------------------------------------------------------------------------------------------------
    Public Const zero_offset_x As Integer = 125
    Public Const zero_offset_y As Integer = 50
    Public Const delta_x As Integer = 125
    Public Const delta_y As Integer = 50
    '--------------------------------------------------------------------------------------------------------------------------------------------
    'Constants For Validity Tests
    '--------------------------------------------------------------------------------------------------------------------------------------------
    Public Const max_length As Double = 2006400
    Public Const min_length As Double = 0
    Public Const max_percent_as_decimal As Double = 1
    Public Const min_percent_as_decimal As Double = 0
    Public Const max_slope_percent As Double = 10000000
    Public Const min_slope_percent As Double = 0
    Public Const max_elev As Double = 1056000
    Public Const min_elev As Double = -1056000
    Public Const min_flow As Double = 0
    Public Const max_flow As Double = 100000000
    Public Const max_drainage_area As Double = 68096000
    Public Const min_drainage_area As Double = 0
    ''' <summary>
    ''' Shares its value, 1E-8, with const_min_mannings below.
    ''' </summary>
    Public Const ALMOST_ZERO As Double = 10 ^ -8

    Public Const const_min_mannings As Double = 10 ^ -8
    Public Const const_max_mannings As Double = 1
    Public Const const_min_sewer_dim As Double = 0
    Public Const const_max_sewer_dim As Double = 360
    Public Const const_max_velocity As Double = 100
    Public Const const_min_velocity As Double = 0

    ''' <summary>
    ''' One entry per blk_option_index member, in enum order (17 values, 0 to 16); the literal sets
    ''' each option's starting default.
    ''' </summary>
    Private Block_Opts As Boolean() = {False, False, True, True, True, True, True, True, True, False, False, True, True, True, True, True, True}
    ''' <summary>
    ''' Thirteen entries indexed by rpt_option_index; the enum has no member with value 1, so slot 1
    ''' is reachable only through ModelOptsArray.
    ''' </summary>
    Private Report_Options As Boolean() = {False, False, True, True, True, True, True, True, True, True, True, True, True}

    Private md5Hash As Byte()
    ''' <summary>
    ''' Keeps the caller's array itself, not a copy, so later changes to that array change the
    ''' stored digest.
    ''' </summary>
    Public Sub ChangeHash(ByRef hash As Byte())
        md5Hash = hash
    End Sub
    ''' <summary>
    ''' With no stored digest, or a null argument, the result is False rather than a comparison.
    ''' </summary>
    Public Function CheckHash(ByRef hash As Byte()) As Boolean
        If md5Hash Is Nothing Then Return False
        If hash Is Nothing Then Return False
        Return compare_byte_arrays(md5Hash, hash)
    End Function
    ''' <summary>
    ''' The digest covers the object's full BinaryFormatter output, so the object graph must be
    ''' serializable or Serialize throws; equal digests need identical serialized bytes.
    ''' </summary>
    Public Function ComputeHash2(ByRef value As Object) As Byte()
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim ms As New MemoryStream
        formatter.Serialize(ms, value)
        Dim temp As Byte() = ms.ToArray
        Dim hasher As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        temp = hasher.ComputeHash(temp)
        Return temp
    End Function
    ''' <summary>
    ''' Checks both arrays for null and for equal length first, then combines every byte with And,
    ''' visiting all positions even after a mismatch is found.
    ''' </summary>
    Public Function compare_byte_arrays(ByVal a As Byte(), ByVal b As Byte()) As Boolean
        If a Is Nothing Or b Is Nothing Then Return False
        If a.Length <> b.Length Then Return False
        Dim retval As Boolean = True
        For i As Integer = 0 To a.Length - 1
            retval = retval And (a(i) = b(i))
        Next
        Return retval
    End Function

    ''' <summary>
    ''' Indexes Block_Opts by the enum's numeric value; for example, SaveGDSP (3) reads
    ''' Block_Opts(3), which defaults to True.
    ''' </summary>
    Public Property ManageSaveOpts(ByVal prop As blk_option_index) As Boolean
        Get
            Return Block_Opts(prop)
        End Get
        Set(ByVal Value As Boolean)
            Block_Opts(prop) = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter hands out the live array, so writing into it changes the options directly.
    ''' </summary>
    Public Property SaveOptsArray() As Boolean()
        Get
            Return Block_Opts
        End Get
        Set(ByVal Value As Boolean())
            Dim tst As blk_option_index
            ' The length is checked against the blk_option_index member count (17); any other
            ' length is silently ignored, and a null Value throws on .Length.
            If Value.Length = System.Enum.GetValues(tst.GetType).Length Then Block_Opts = Value
        End Set
    End Property
    ''' <summary>
    ''' Same indexing as ManageSaveOpts, e.g. SWRSFlow (9) reads Report_Options(9).
    ''' </summary>
    Public Property ManageModelOpts(ByVal prop As rpt_option_index) As Boolean
        Get
            Return Report_Options(prop)
        End Get
        Set(ByVal Value As Boolean)
            Report_Options(prop) = Value
        End Set
    End Property
    Public Property ModelOptsArray() As Boolean()
        Get
            Return Report_Options
        End Get
        Set(ByVal Value As Boolean())
            ' Only an array as long as Report_Options (indexed up to the largest rpt_option_index)
            ' is accepted; any other length is ignored.
            If Value.Length = Report_Options.Length Then Report_Options = Value
        End Set
    End Property

    ''' <summary>
    ''' Values 0 to 16 are contiguous and double as positions in Block_Opts, so adding or reordering
    ''' members must keep the array literal in step.
    ''' </summary>
    Public Enum blk_option_index
        UsesXML = 0
        SaveReqdOnly = 1
        SaveFSAP = 2
        SaveGDSP = 3
        SaveEDSP = 4
        SaveFMOD = 5
        SavePROF = 6
        SaveIMGL = 7
        ValidateLoad = 8
        VerboseValidate = 9
        LoadReqdOnly = 10
        LoadFSAP = 11
        LoadGDSP = 12
        LoadEDSP = 13
        LoadFMOD = 14
        LoadProf = 15
        LoadIMGL = 16
    End Enum
    ''' <summary>
    ''' Values double as Report_Options positions; 1 is skipped, so the array stays one longer than
    ''' the member count.
    ''' </summary>
    Public Enum rpt_option_index
        NoReport = 0
        MNHLActive = 2
        MNHLBasins = 3
        MNHLHydro = 4
        MNHLElev = 5
        SWRSActive = 6
        SWRSDims = 7
        SWRSElev = 8
        SWRSFlow = 9
        SUMHGL = 10
        SUMEGL = 11
        SUMEXINFO = 12
    End Enum

End Module
