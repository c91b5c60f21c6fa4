Imports Xunit
Imports TELRORIA

''' <summary>
''' Tests QUALEZASystem in two ways: validating a small network hung under an outfall, and linking
''' freely drawn sewers by their end points. The validation test builds its network through
''' BuildNetwork and AddPair, runs QUALEZAValidator after each change, and reads the result through
''' Problems. The connection tests place sewers by coordinates and call RefreshConnections to make
''' parent and child links.
''' </summary>
Public Class SystemTests

    ' A pair of the shared inputs with no bend or manhole loss, named by its numbers.
    Private Shared Function AddPair(ByVal sys As QUALEZASystem, ByVal parent As QUALEZASystem.ManholeSewer) As QUALEZASystem.ManholeSewer
        Dim ms As QUALEZASystem.ManholeSewer = Networks.AddPair(sys, parent, "2", "105", "100")
        ms.Name = ""
        ' Zero bend and manhole loss keep these losses out of the validation results.
        ms.Sewer_Kb = "0"
        ms.Sewer_Km = "0"
        Return ms
    End Function

    ' The outfall (sewer 0) with a main line of two pairs and a branch.
    Private Shared Function BuildNetwork(ByRef branch As QUALEZASystem.ManholeSewer) As QUALEZASystem
        Dim sys As QUALEZASystem = Networks.NewSystem()
        Dim outfall As QUALEZASystem.ManholeSewer = Networks.AddOutfall(sys)
        outfall.Name = ""
        Dim main1 As QUALEZASystem.ManholeSewer = AddPair(sys, outfall)
        AddPair(sys, main1)
        ' The branch is a second child of main1, and it goes back to the caller through the ByRef
        ' parameter.
        branch = AddPair(sys, main1)
        Return sys
    End Function

    Private Shared Function Problems(ByVal results() As TELRORIA.Validator.ValidationError) As List(Of String)
        Dim found As New List(Of String)
        For Each ve As TELRORIA.Validator.ValidationError In results
            ' Info entries, such as the closing completion message, are dropped, so an empty list
            ' means no warning or error was found.
            If ve.Priority <> TELRORIA.Validator.ValidationError.PriorityLevels.Info Then found.Add(ve.ToString)
        Next
        Return found
    End Function

    <Fact>
    Public Sub NetworkUnderOutfallValidatesCleanAndReportsOutOfRangeValue()
        Dim branch As QUALEZASystem.ManholeSewer = Nothing
        Dim sys As QUALEZASystem = BuildNetwork(branch)
        Dim results() As TELRORIA.Validator.ValidationError = New QUALEZA.Validator.QUALEZAValidator().Validate(sys)
        Assert.Equal(" Validation Complete! ", results(results.Length - 1).Message)
        Assert.Empty(Problems(results))

        ' A runoff coefficient of 1.5 lies outside 0 to 1, so exactly one problem is expected, and
        ' it must name the branch.
        branch.Basin_C = "1.5"
        results = New QUALEZA.Validator.QUALEZAValidator().Validate(sys)
        Assert.Equal(" Validation Complete! ", results(results.Length - 1).Message)
        Dim found As List(Of String) = Problems(results)
        Assert.Single(found)
        Assert.Contains("Urban Runoff Coeficient must be between 0 and 1", found(0))
        Assert.Contains(branch.Name, found(0))

        ' A return period of 0 is refused, and so is a manhole number that another pair holds.
        branch.Basin_C = "0.6"
        sys.retPd = "0"
        found = Problems(New QUALEZA.Validator.QUALEZAValidator().Validate(sys))
        Assert.Single(found)
        Assert.Contains("Rainfall return period must be greater than 0!", found(0))
        ' Manhole 0 already belongs to the outfall, so the setter refuses the number.
        Assert.Equal("There is already a manhole 0", Assert.Throws(Of ArgumentException)(Sub() branch.ManholeNumber = 0).Message)
    End Sub

    <Fact>
    Public Sub RefreshConnectionsSnapsChildWithinEightUnits()
        Dim sys As QUALEZASystem = Networks.NewSystem()
        Dim outfall As QUALEZASystem.ManholeSewer = Networks.AddSewer(sys, New PointF(0, 0), New PointF(50, 0))
        ' This sewer starts 8 units from the outfall's end at (50,0), so it snaps to the outfall.
        ' The next sewer starts 9 units away at (50,9) and is left unlinked.
        Dim near As QUALEZASystem.ManholeSewer = Networks.AddSewer(sys, New PointF(58, 0), New PointF(150, 0))
        Dim far As QUALEZASystem.ManholeSewer = Networks.AddSewer(sys, New PointF(50, 9), New PointF(50, 200))

        sys.RefreshConnections()

        Assert.Same(outfall, near.Parent)
        Assert.True(outfall.Children.Contains(near.Key))
        Assert.Equal(New PointF(50, 0), near.ParentConnectPoint)
        Assert.Null(far.Parent)
        Assert.Null(outfall.Parent)
    End Sub

    <Fact>
    Public Sub RefreshConnectionsThrowsForLoop()
        Dim sys As QUALEZASystem = Networks.NewSystem()
        Networks.AddSewer(sys, New PointF(0, 0), New PointF(100, 0))
        ' This sewer starts 2 units from the first sewer's end and ends 3 units from its start, so
        ' each would become the other's parent.
        Networks.AddSewer(sys, New PointF(102, 0), New PointF(3, 0))

        Assert.Throws(Of FSASystem.ElementLoopException)(Sub() sys.RefreshConnections())
    End Sub

End Class
