Option Strict On
Option Explicit On 
Imports System.Reflection
Imports System.Drawing

''' <summary>
''' The bitmaps load from the assembly holding QUALEZASystem when the module is first used. A
''' resource name that does not exactly match an embedded manifest name (case-sensitive) yields
''' Nothing, and Bitmap construction then throws.
''' </summary>
Module StaticImages
    
    'define proxy bitmaps to be used as tree contect menu items
    Private DSPBMP As Bitmap = New Bitmap(System.Reflection.Assembly.GetAssembly(GetType(QUALEZASystem)).GetManifestResourceStream("QUALEZA.Display.bmp"))
    Private CONSTBMP As Bitmap = New Bitmap(System.Reflection.Assembly.GetAssembly(GetType(QUALEZASystem)).GetManifestResourceStream("QUALEZA.Constraints.bmp"))
    Private DATABMP As Bitmap = New Bitmap(System.Reflection.Assembly.GetAssembly(GetType(QUALEZASystem)).GetManifestResourceStream("QUALEZA.Rainfall.bmp"))
    Private IDBMP As Bitmap = New Bitmap(System.Reflection.Assembly.GetAssembly(GetType(QUALEZASystem)).GetManifestResourceStream("QUALEZA.ID.bmp"))
    Private MANHOLEBMP As Bitmap = New Bitmap(System.Reflection.Assembly.GetAssembly(GetType(QUALEZASystem)).GetManifestResourceStream("QUALEZA.Manhole.bmp"))
    Private BASINBMP As Bitmap = New Bitmap(System.Reflection.Assembly.GetAssembly(GetType(QUALEZASystem)).GetManifestResourceStream("QUALEZA.SubBasin.bmp"))
    Private SEWERBMP As Bitmap = New Bitmap(System.Reflection.Assembly.GetAssembly(GetType(QUALEZASystem)).GetManifestResourceStream("QUALEZA.Sewer.bmp"))
    Private RESULTSBMP As Bitmap = New Bitmap(System.Reflection.Assembly.GetAssembly(GetType(QUALEZASystem)).GetManifestResourceStream("QUALEZA.Results.bmp"))
    
    'These functions make the bit maps in this module available outside the module
    ' and its namespace
    Public Function getDisplayBMP() As Bitmap
        ' Each getter hands out the one shared instance, so disposing or drawing on it affects
        ' every other user.
        Return DSPBMP
    End Function
    Public Function geConstraintsBMP() As Bitmap
        Return CONSTBMP
    End Function
    Public Function getRainDataBMP() As Bitmap
        Return DATABMP
    End Function
    Public Function getIDBMP() As Bitmap
        Return IDBMP
    End Function
    Public Function getManholeBMP() As Bitmap
        Return MANHOLEBMP
    End Function
    Public Function getBasinBMP() As Bitmap
        Return BASINBMP
    End Function
    Public Function getSewerBMP() As Bitmap
        Return SEWERBMP
    End Function
    Public Function getResultsBMP() As Bitmap
        Return RESULTSBMP
    End Function
End Module
