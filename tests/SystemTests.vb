Imports Xunit
Imports TELRORIA

Public Class SystemTests

    ' A new system with the return period and rainfall depth a user enters first. is_loading keeps
    ' the first element from asking about the outfall.
    Private Shared Function NewSystem() As QUALEZASystem
        Dim sys As New QUALEZASystem
        sys.is_loading = True
        sys.retPd = "5"
        sys.IForm_P1 = "1.5"
        Return sys
    End Function

    Private Shared Function AddPair(ByVal sys As QUALEZASystem, ByVal parent As QUALEZASystem.ManholeSewer) As QUALEZASystem.ManholeSewer
        Dim ms As New QUALEZASystem.ManholeSewer
        sys.Elements.AddElement(ms)
        ms.ApplyDefaults()
        ms.Name = ""
        ms.Sewer_Type = UDSMathStructures.SewerType.CIRCULAR
        ms.Manhole_Zu = "105"
        ms.Basin_A = "2"
        ms.Basin_C = "0.6"
        ms.Basin_C5 = "0.4"
        ms.Basin_Lo = "100"
        ms.Basin_So = "2"
        ms.Basin_Lf = "300"
        ms.Basin_Vf = "2"
        ms.Sewer_Ls = "200"
        ms.Sewer_Ss = "0.5"
        ms.Sewer_N = "0.013"
        ms.Sewer_Kb = "0"
        ms.Sewer_Km = "0"
        ms.Sewer_Zu = "100"
        If parent IsNot Nothing Then
            ms.Parent = parent
            parent.Children.AddElement(ms)
        End If
        Return ms
    End Function

    ' The outfall (sewer 0) with a main line of two pairs and a branch.
    Private Shared Function BuildNetwork(ByRef branch As QUALEZASystem.ManholeSewer) As QUALEZASystem
        Dim sys As QUALEZASystem = NewSystem()
        Dim outfall As New QUALEZASystem.ManholeSewer
        sys.Elements.AddElement(outfall)
        outfall.SewerNumber = 0
        outfall.ManholeNumber = 0
        outfall.Name = ""
        outfall.Manhole_Zu = "100"
        Dim main1 As QUALEZASystem.ManholeSewer = AddPair(sys, outfall)
        AddPair(sys, main1)
        branch = AddPair(sys, main1)
        Return sys
    End Function

    Private Shared Function Problems(ByVal results() As TELRORIA.Validator.ValidationError) As List(Of String)
        Dim found As New List(Of String)
        For Each ve As TELRORIA.Validator.ValidationError In results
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

        branch.Basin_C = "1.5"
        results = New QUALEZA.Validator.QUALEZAValidator().Validate(sys)
        Assert.Equal(" Validation Complete! ", results(results.Length - 1).Message)
        Dim found As List(Of String) = Problems(results)
        Assert.Single(found)
        Assert.Contains("Urban Runoff Coeficient must be between 0 and 1", found(0))
        Assert.Contains(branch.Name, found(0))
    End Sub

    <Fact>
    Public Sub RefreshConnectionsSnapsChildWithinEightUnits()
        Dim sys As QUALEZASystem = NewSystem()
        Dim outfall As New QUALEZASystem.ManholeSewer
        Dim near As New QUALEZASystem.ManholeSewer
        Dim far As New QUALEZASystem.ManholeSewer
        sys.Elements.AddElement(outfall)
        sys.Elements.AddElement(near)
        sys.Elements.AddElement(far)
        outfall.ParentConnectPoint = New PointF(0, 0)
        outfall.ChildConnectPoint = New PointF(50, 0)
        near.ParentConnectPoint = New PointF(58, 0)
        near.ChildConnectPoint = New PointF(150, 0)
        far.ParentConnectPoint = New PointF(50, 9)
        far.ChildConnectPoint = New PointF(50, 200)

        sys.RefreshConnections()

        Assert.Same(outfall, near.Parent)
        Assert.True(outfall.Children.Contains(near.Key))
        Assert.Equal(New PointF(50, 0), near.ParentConnectPoint)
        Assert.Null(far.Parent)
        Assert.Null(outfall.Parent)
    End Sub

    <Fact>
    Public Sub RefreshConnectionsThrowsForLoop()
        Dim sys As QUALEZASystem = NewSystem()
        Dim a As New QUALEZASystem.ManholeSewer
        Dim b As New QUALEZASystem.ManholeSewer
        sys.Elements.AddElement(a)
        sys.Elements.AddElement(b)
        a.ParentConnectPoint = New PointF(0, 0)
        a.ChildConnectPoint = New PointF(100, 0)
        b.ParentConnectPoint = New PointF(102, 0)
        b.ChildConnectPoint = New PointF(3, 0)

        Assert.Throws(Of FSASystem.ElementLoopException)(Sub() sys.RefreshConnections())
    End Sub

End Class
