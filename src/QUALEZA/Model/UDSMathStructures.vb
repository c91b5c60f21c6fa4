Imports System.Runtime.InteropServices

''' <summary>
''' The structures shared with the native math engine (UDSMath211). They are handed ByRef to the
''' engine's functions, so the field order, the types and the nesting must stay exactly as the
''' engine's C header repeats them: Doubles for every quantity, retPd a Short, enums Int32.
''' Unset inputs are NaN; result fields are 0 until the engine fills them.
''' </summary>
Namespace UDSMathStructures

    Public Enum CBOOLStructure As Integer
        CBOOL_FALSE = 0
        CBOOL_TRUE = 1
    End Enum

    ''' <summary>
    ''' Rainfall intensity method. The codes are those of the legacy DAT/BSD cards: 1 formula,
    ''' 2 table.
    ''' </summary>
    Public Enum IntensityMethod As Integer
        Formula = 1
        Table = 2
    End Enum

    ''' <summary>
    ''' Sewer cross section. The codes are those of the DAT/BSD files and the validator:
    ''' Circular (1), Box (2), Ellipse (3).
    ''' </summary>
    Public Enum SewerType As Integer
        CIRCULAR = 1
        BOX = 2
        ELLIPSE = 3
    End Enum

#Region "System"
    ''' <summary>
    ''' Rainfall formula I = A * P1 / (B + Tc) ^ C.
    ''' </summary>
    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSIntensityFormula
        Public P1 As Double
        Public A As Double
        Public B As Double
        Public C As Double
    End Structure

    ''' <summary>
    ''' Rainfall intensity (in/hr) at 5, 10, 20, 30, 40, 60 and 120 minutes.
    ''' </summary>
    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSIntensityTable
        Public I_005 As Double
        Public I_010 As Double
        Public I_020 As Double
        Public I_030 As Double
        Public I_040 As Double
        Public I_060 As Double
        Public I_120 As Double
    End Structure

    ''' <summary>
    ''' Trench side slope and minimum width in; total trench volume (cu ft) out.
    ''' </summary>
    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSExcavationParam
        Public S_s As Double
        Public W_min As Double
        Public V_total As Double
    End Structure

    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSGlobalParam
        Public I_Type As IntensityMethod
        Public retPd As Short
        Public I_Formula As UDSIntensityFormula
        Public I_Table As UDSIntensityTable
        Public C_u As Double
        Public Lmax_r As Double
        Public Lmax_u As Double
        Public tc_override As CBOOLStructure
        Public D_min As Double
        Public K_d As Double
        Public V_max As Double
        Public V_min As Double
        Public HGL_o As Double
        Public exInfo As UDSExcavationParam
    End Structure
#End Region

#Region "Elements"
    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSBasin
        'Input
        Public A As Double
        Public C As Double
        Public C_5 As Double
        Public L_o As Double
        Public S_o As Double
        Public L_f As Double
        Public V_f As Double
        'Output
        Public To_basin As Double
        Public Tf_basin As Double
        Public Tc_basin As Double
        Public I_basin As Double
        Public Tc_manhole As Double
        Public I_manhole As Double
    End Structure

    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSManhole
        Public Z_e As Double
    End Structure

    ''' <summary>
    ''' Rise (H) and span (W) in inches.
    ''' </summary>
    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSSewerDims
        Public H As Double
        Public W As Double
    End Structure

    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSSewerFlow
        Public Q_total As Double
        Public Q_local As Double
    End Structure

    ''' <summary>
    ''' A flow condition: depth D (in), velocity V (fps), area A (in²), wetted perimeter P,
    ''' Froude number Fr.
    ''' </summary>
    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSFlowCondition
        Public D As Double
        Public V As Double
        Public A As Double
        Public P As Double
        Public Fr As Double
    End Structure

    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSSewer
        'Input
        Public isInvert As CBOOLStructure
        Public crossSection As SewerType
        Public givenDims As UDSSewerDims
        Public givenFlow As UDSSewerFlow
        Public Z_u As Double
        Public L_s As Double
        Public S_s As Double
        Public n As Double
        Public K_b As Double
        Public K_m As Double
        'Output
        Public calcDims As UDSSewerDims
        Public usedDims As UDSSewerDims
        Public calcFlow As UDSSewerFlow
        Public critCond As UDSFlowCondition
        Public normCond As UDSFlowCondition
        Public capacity As UDSFlowCondition
        Public pressCond As UDSFlowCondition
        Public H_b As Double
        Public H_m As Double
        Public H_f As Double
        Public L_u As Double
        Public HGL_U As Double
        Public HGL_D As Double
        Public EGL_U As Double
        Public EGL_D As Double
    End Structure

    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure SwrExcavationInfo
        Public Wt_U As Double
        Public Wt_D As Double
        Public He_U As Double
        Public He_D As Double
        Public Hc_U As Double
        Public Hc_D As Double
        Public t As Double
        Public bed As Double
        Public Wb As Double
        Public V_ex As Double
    End Structure

    ''' <summary>
    ''' One manhole/sewer pair as the engine sees it; ID is the sewer number (0 is the outfall).
    ''' </summary>
    <Serializable()> <StructLayout(LayoutKind.Sequential)> Public Structure UDSElement
        Public ID As Integer
        Public basin As UDSBasin
        Public manhole As UDSManhole
        Public sewer As UDSSewer
        Public exInfo As SwrExcavationInfo
    End Structure

    ''' <summary>
    ''' An element with the ID of its downstream parent, as handed to uds_addManholeSewer.
    ''' </summary>
    <Serializable()> Public Structure ElementConnection
        Public parentId As Integer
        Public element As UDSElement
    End Structure
#End Region

End Namespace
