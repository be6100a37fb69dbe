Public Class LocatorTests
    Inherits TestDb

    Private Shared Function NewSkus(ByVal ParamArray codes() As String) As Skus
        Dim skus As New Skus(codes.Length)
        For Each code As String In codes
            Dim sku As New Sku
            sku.Code = code
            skus.Add(sku)
        Next
        Return skus
    End Function

    Private Shared Function NewLocation(ByVal id As Integer, ByVal ParamArray skuAndQuantity() As Object) As Location
        Dim loc As New Location(1)
        loc.ID = id
        loc.Inventorys = NewInventorys(skuAndQuantity)
        Return loc
    End Function

    Private Shared Function NewInventorys(ByVal ParamArray skuAndQuantity() As Object) As Inventorys
        Dim invs As New Inventorys
        For i As Integer = 0 To skuAndQuantity.Length - 1 Step 2
            Dim inv As New Inventory
            inv.Sku.Code = CStr(skuAndQuantity(i))
            inv.Quantity = CInt(skuAndQuantity(i + 1))
            invs.Add(inv)
        Next
        Return invs
    End Function

    <Fact>
    Public Sub LocatorSplitsANeedAcrossTwoLocations()
        AddStock(100, "55401", "S1", 9)
        AddStock(12, "55402", "S1", 2)
        AddStock(15, "60601", "S1", 1)
        Dim selling As New Location(0)
        selling.ID = 100
        Dim locs As Locations = New FulfillingLocator().ScoreLocationsBySku(NewSkus("S1", "S1", "S1"), selling)
        Assert.Equal(2, locs.Count)
        Assert.Equal(12, locs(0).ID)
        Assert.Equal(2, locs(0).InventoryToSend("S1").Quantity)
        Assert.Equal(15, locs(1).ID)
        Assert.Equal(1, locs(1).InventoryToSend("S1").Quantity)
    End Sub

    ''' <summary>
    ''' App.config: inventory x2 clamped to 0..10, all items 10, item bonus 1 a sku held, store 900
    ''' the distribution centre with 2 x 5.
    ''' </summary>
    <Fact>
    Public Sub ScoreFollowsTheConfiguredWeights()
        Dim calc As New ScoreCalculator
        Dim needTwo As Inventorys = NewInventorys("S1", 2)
        ' Holding more than needed: 3 x 2 + 10 + 1.
        Assert.Equal(17.0, calc.GetScore(NewLocation(12, "S1", 3), needTwo, ""))
        ' Holding just what is needed earns no all-items value: 2 x 2 + 1.
        Assert.Equal(5.0, calc.GetScore(NewLocation(12, "S1", 2), needTwo, ""))
        ' Stock above the maximum counts as the maximum: 10 x 2 + 10 + 1.
        Assert.Equal(31.0, calc.GetScore(NewLocation(12, "S1", 15), needTwo, ""))
        ' A sku no longer needed adds no inventory, only the item bonus: 0 + 10 + 1.
        Assert.Equal(11.0, calc.GetScore(NewLocation(12, "S1", 3), NewInventorys("S1", 0), ""))
        ' The distribution centre adds 2 x 5, but not to a location with nothing to offer.
        Assert.Equal(27.0, calc.GetScore(NewLocation(900, "S1", 3), needTwo, ""))
        Assert.Equal(0.0, calc.GetScore(NewLocation(900), needTwo, ""))
    End Sub
End Class
