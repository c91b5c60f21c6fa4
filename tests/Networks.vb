' The networks and the main window the tests build, made one way for every test file.
Friend Module Networks

    ' is_loading keeps the first element from asking about the outfall. The return period and one
    ' hour rainfall depth are the ones a user enters first; "" leaves one unset, as a new system has it.
    Friend Function WithRainfall(ByVal sys As QUALEZASystem, Optional ByVal returnPeriod As String = "5", Optional ByVal oneHourDepth As String = "1.5") As QUALEZASystem
        sys.is_loading = True
        sys.retPd = returnPeriod
        sys.IForm_P1 = oneHourDepth
        Return sys
    End Function

    Friend Function NewSystem(Optional ByVal returnPeriod As String = "5", Optional ByVal oneHourDepth As String = "1.5") As QUALEZASystem
        Return WithRainfall(New QUALEZASystem, returnPeriod, oneHourDepth)
    End Function

    ' The outfall (sewer and manhole 0) at its ground elevation. Without the system's defaults its
    ' other inputs stay at a new pair's zeros; with them they are empty, as a drawn pair's are.
    Friend Function AddOutfall(ByVal sys As QUALEZASystem, Optional ByVal ground As String = "100", Optional ByVal withSystemDefaults As Boolean = False) As QUALEZASystem.ManholeSewer
        Dim outfall As New QUALEZASystem.ManholeSewer
        sys.Elements.AddElement(outfall)
        If withSystemDefaults Then outfall.ApplyDefaults()
        outfall.SewerNumber = 0
        outfall.ManholeNumber = 0
        outfall.Manhole_Zu = ground
        Return outfall
    End Function

    ' A circular manhole-sewer pair under parent, with the basin and sewer inputs the tests share.
    ' EngineTests' hand-worked numbers rest on these values: change none of them here.
    Friend Function AddPair(ByVal sys As QUALEZASystem, ByVal parent As QUALEZASystem.ManholeSewer, ByVal area As String, ByVal ground As String, ByVal invert As String, Optional ByVal length As String = "200") As QUALEZASystem.ManholeSewer
        Dim ms As New QUALEZASystem.ManholeSewer
        sys.Elements.AddElement(ms)
        ms.ApplyDefaults()
        ms.Sewer_Type = UDSMathStructures.SewerType.CIRCULAR
        ms.Manhole_Zu = ground
        ms.Basin_A = area
        ms.Basin_C = "0.6"
        ms.Basin_C5 = "0.4"
        ms.Basin_Lo = "100"
        ms.Basin_So = "2"
        ms.Basin_Lf = "300"
        ms.Basin_Vf = "2"
        ms.Sewer_Ls = length
        ms.Sewer_Ss = "0.5"
        ms.Sewer_N = "0.013"
        ms.Sewer_Kb = "0.05"
        ms.Sewer_Km = "0.25"
        ' Set after the length and slope: the downstream invert is resolved from all three.
        ms.Sewer_Zu = invert
        ms.Parent = parent
        parent.Children.AddElement(ms)
        Return ms
    End Function

    ' A pair drawn from its parent (downstream) point to its child point, with no inputs and not yet
    ' joined to any other.
    Friend Function AddSewer(ByVal sys As QUALEZASystem, ByVal parentPoint As PointF, ByVal childPoint As PointF) As QUALEZASystem.ManholeSewer
        Dim sewer As New QUALEZASystem.ManholeSewer
        sys.Elements.AddElement(sewer)
        sewer.ParentConnectPoint = parentPoint
        sewer.ChildConnectPoint = childPoint
        Return sewer
    End Function

    ' The main window built and shown as Startup.Main does: its Load brings in the master module
    ' and creates the new system with its element tool buttons.
    Friend Function MainWindow() As Form
        Dim MainForm As Form = CType(Activator.CreateInstance(Reflection.Assembly.Load("QUALEZA2009").GetType("TELRORIA.frmVIS")), Form)
        MainForm.Show()
        Application.DoEvents()
        Return MainForm
    End Function

    ' The system the main window holds (its CurrentSystem).
    Friend Function CurrentSystem(ByVal MainForm As Form) As QUALEZASystem
        Return CType(MainForm.GetType.GetField("CurrentSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(MainForm), QUALEZASystem)
    End Function

End Module
