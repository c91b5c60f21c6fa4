Option Explicit On
Option Strict On
Imports System.Drawing
Public Module Constants

    '-------------------------------------------------------------------
    '  Global Constants
    '-------------------------------------------------------------------

    'CLICK DETECTION RANGE FOR MAP OBJECTS

    Public Const ClickTolerance As Single = 8  'Pixel tolerance for identifying links
    ''' <summary>
    ''' Shares the value 8 with ClickTolerance but is a separate setting, so either can change
    ''' alone.
    ''' </summary>
    Public Const MaxConnectDistance As Single = 8 '' Pixel tolerance for linking connector lines to nodes.
    '---------------------------------------------------------------
    '  Constants used in double buffered drawing.
    '------------------------------------------------------------------------------------
    '   DegreeScaleFactor = degrees/radian
    '   ArrowLength = Screen size (pixels) of arrowheads on conduit/swmm links
    '   LabelOffset = Screen distance between a map object & its label
    '------------------------------------------------------------------------------------
    Friend Const DegreeScaleFactor As Double = 180 / Math.PI
    Friend Const ArrowLength As Double = 10
    Public Const LabelOffset As Single = 6
    Public Const MaxClickJitter As Integer = 4
    '-----------------------------------------------------------------------------
    '   Constants used to store when ArrowOption, LabelOption change
    '-----------------------------------------------------------------------------
    Friend Const MasterModule As String = "QUALEZA.Module"
    Public Const ArrowsOption As String = "Arrows"
    Public Const LabelsOption As String = "Labels"
    ''' <summary>
    ''' FileDialog filter made of description|pattern pairs, with patterns inside one entry
    ''' separated by ";". A new type needs its own pair and an entry in the "All Image Files" list.
    ''' FilterIndex is 1-based, so 10 is All Image Files and 11 is All Files.
    ''' </summary>
    Public Const ImageFilter As String = "Bitmap (*.bmp)|*.bmp|Joint Photographic Experts Group (*.jpg)|*.jpg|Graphics Interchange Format (*.gif)|*.gif|Tagged Image File Format (*.tif)|*.tif|Portable Network Graphics (*.png)|*.png|Windows Metafile (*.wmf)|*.wmf|Enhanced Windows Metafile (*.emf)|*.emf|Icon (*.ico)|*.ico|Exchangable Image File (*.exif)|*.exif|All Image Files|*.bmp;*.emf;*.exif;*.jpg;*.gif;*.tif;*.png;*.wmf;*.ico|All Files|*.*"

    '----------------------------------------------
    ' Constants for incopperating a Idealized</Urban>Sewer project
    '----------------------------------------------

    ' Offsets for incoperating Idealized project coordinates in current graphic coordinates
    Public Const SYSTEM_OFFSET_X As Single = 100
    Public Const SYSTEM_OFFSET_Y As Single = 100

End Module
