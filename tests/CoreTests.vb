Imports Xunit
Imports Serial_Collections

Public Class CoreTests

    <Fact>
    Public Sub SerialCollectionKeysAreUniqueAndRenewedOnRemove()
        Dim col As New Serial_Collection(Of Integer)
        Dim k1 As String = col.add(1)
        Dim k2 As String = col.add(2)
        col.add(3, "fixed")
        Assert.NotEqual(k1, k2)
        Assert.Equal(3, col.Item("fixed"))
        ' A second add under a key already in use must throw ArgumentException, so keys stay
        ' unique.
        Assert.Throws(Of ArgumentException)(Sub() col.add(4, "fixed"))
        col.remove(1)
        Assert.Equal(2, col.Count)
        ' After the removal the custom key no longer finds anything, while the value 3 is still
        ' held.
        Assert.False(col.Contains("fixed"))
        Assert.True(col.Contains(3))
    End Sub

End Class
