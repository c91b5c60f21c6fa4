Imports Xunit

' The engine keeps one state and the model one result hash, so tests that run it share a collection.
<Collection("UDSMath211")>
Public Class EngineTests

    ' The outfall (sewer 0, tailwater 93 ft) with a main sewer and two branches into it. Rainfall
    ' I = 28.5 * 1.5 / (10 + Tc) ^ 0.786 (the system's default constants, depth 1.5 in); the numbers
    ' below rest on the shared pair inputs (C 0.6, Kb 0.05, Km 0.25, ...).
    Private Shared Function Network(ByRef main As QUALEZASystem.ManholeSewer, ByRef leaf As QUALEZASystem.ManholeSewer) As QUALEZASystem
        Dim sys As QUALEZASystem = Networks.NewSystem()
        Dim outfall As QUALEZASystem.ManholeSewer = Networks.AddOutfall(sys)
        main = Networks.AddPair(sys, outfall, "2", "101", "92")
        leaf = Networks.AddPair(sys, main, "6", "103", "93.5")
        Networks.AddPair(sys, main, "3", "102", "93.2")
        Return sys
    End Function

    <Fact>
    Public Sub ModelLiteGivesRationalFlowSizeGradeLinesAndExcavation()
        Dim main As QUALEZASystem.ManholeSewer = Nothing
        Dim leaf As QUALEZASystem.ManholeSewer = Nothing
        Dim sys As TELRORIA.FSASystem = Network(main, leaf)
        Assert.Equal("Model ran Sucessfully", New Model.QUALEZA_model().ModelLite(sys, 93.0))

        ' Leaf basin by hand: To = 0.395 (1.1 - 0.4) 100^0.5 / 0.02^(1/3) = 10.19, Tf = 300 / 2 / 60
        ' = 2.50, capped at 10 + 400 / 180 = 12.22 min; I = 42.75 / 22.22^0.786 = 3.736 in/hr;
        ' Q = C I A = 0.6 * 3.736 * 6 = 13.45 cfs.
        Assert.Equal(12.22, leaf.Basin_Tc, 2)
        Assert.Equal(13.45, leaf.Sewer_Calc_Qlocal, 2)
        ' At n 0.013 and 0.5 %, 21 in carries 11.9 cfs at 0.9 of its rise, 24 in carries 17.0.
        Assert.Equal(24.0, leaf.Sewer_UsedH)
        ' The main sewer takes all three basins and starts at the tailwater.
        Assert.True(main.Sewer_Calc_Qtotal > leaf.Sewer_Calc_Qtotal + 6.0)
        Assert.Equal(93.0, main.Sewer_WD, 6)
        Assert.True(main.Sewer_WU > main.Sewer_WD)
        Assert.True(leaf.Sewer_ED > main.Sewer_EU)
        Assert.True(CType(sys, QUALEZASystem).exInfo_Vol > 0)
    End Sub

    <Fact>
    Public Sub ModelLiteReportsEngineErrorThroughGetErrorMessage()
        Dim main As QUALEZASystem.ManholeSewer = Nothing
        Dim leaf As QUALEZASystem.ManholeSewer = Nothing
        Dim sys As TELRORIA.FSASystem = Network(main, leaf)
        leaf.Basin_C = ""
        Assert.Equal("Rational Method Solver Failed (1054): Invalid Input detected while calculating local flow contribution.", New Model.QUALEZA_model().ModelLite(sys, 93.0))
    End Sub

End Class
