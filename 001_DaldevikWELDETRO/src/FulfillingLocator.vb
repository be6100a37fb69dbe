' Chooses which locations should ship a set of requested skus by greedily taking the best-scoring
' location, allocating what it holds and repeating until the request is covered or a pass makes no
' progress. The requested skus are first collapsed into per-code counts, which the loop lowers as
' stock is moved into each chosen location's InventoryToSend. The SkuStatuses overloads then
' expand those allocations into one SkuFulfill per unit, each tied to a distinct status row id.
Option Explicit On 
Public Class FulfillingLocator

    Public Sub New()
        MyBase.new()

    End Sub
    Public Function ScoreLocationsBySku(ByVal skus As Skus, ByVal excludeLocs As Locations) As Locations
        Dim calculator As New ScoreCalculator
        Dim startingQuantity As Integer
        Dim loopQuantity As Integer
        Dim overallInvs As Inventorys = RequestedSkusToInventorys(skus)
        Dim locs As New Locations


        ' The same candidate list is rescored on every pass, so stock lowered by an earlier
        ' allocation affects later scores.
        Dim availLocs As Locations = Data.LoadLocations(skus, excludeLocs)
        startingQuantity = overallInvs.TotalQuantity
        Do
            If availLocs.Count = 0 Then
                Return locs

            End If
            For Each loc As Location In availLocs
                loc.Score = calculator.GetScore(loc, overallInvs, "")

            Next
            ' LocationComparer sorts by descending score, so index 0 is the best candidate; a best
            ' score of 0 means no location can help, and the picks so far are returned.
            availLocs.Sort(New LocationComparer)
            If availLocs(0).Score = 0 Then
                Return locs
            End If
            locs.Add(availLocs(0))
            Dim bestLoc As Location = availLocs(0)
            For Each inv As Inventory In bestLoc.Inventorys.Values
                If overallInvs(inv.Sku.Code).Quantity > 0 Then
                    Dim skuLeft As Inventory = overallInvs(inv.Sku.Code)
                    ' Example: 3 units of A are still needed and the location holds 2, so all 2
                    ' are sent, 1 stays needed and the location's A drops to 0. If it held 5
                    ' instead, the else branch sends 3, leaves it 2 and clears the need.
                    If skuLeft.Quantity > inv.Quantity Then
                        skuLeft.Quantity -= inv.Quantity
                        Dim invToSend As New Inventory
                        invToSend.Sku = inv.Sku
                        invToSend.Quantity = inv.Quantity
                        bestLoc.InventoryToSend.Add(invToSend)
                        inv.Quantity = 0
                    Else
                        Dim invToSend As New Inventory
                        invToSend.Sku = inv.Sku
                        invToSend.Quantity = skuLeft.Quantity
                        bestLoc.InventoryToSend.Add(invToSend)
                        inv.Quantity -= skuLeft.Quantity
                        skuLeft.Quantity = 0

                    End If

                End If


            Next
            loopQuantity = overallInvs.TotalQuantity
            ' Stops when a pass allocated nothing, since the same pick would otherwise repeat
            ' forever, or when everything requested is allocated.
            If startingQuantity = loopQuantity Or loopQuantity = 0 Then
                Exit Do
            End If
            startingQuantity = loopQuantity

        Loop
        Return locs
        
    End Function

    Public Function ScoreLocationsBySku(ByVal skus As Skus, ByVal sellingLocation As Location) As Locations
        Dim locs As New Locations
        locs.Add(sellingLocation)
        Return ScoreLocationsBySku(skus, locs)
    End Function
    Public Function ScoreLocationsBySku(ByVal excludeLocs As Locations, ByVal skuStats As SkuStatuses) As Locations
        Return ScoreLocationsBySku(skuStats.ToSkus, excludeLocs)
    End Function
    Public Function ScoreLocationsBySku(ByVal skuStats As SkuStatuses, ByVal sellingLocation As Location) As SkuFulfills
        Return SelectedLocationsToSkuFulfills(Me.ScoreLocationsBySku(skuStats.ToSkus, sellingLocation), skuStats)
    End Function
    Public Function ScoreLocationsBySku(ByVal skuStats As SkuStatuses, ByVal excludeLocs As Locations) As SkuFulfills
        Return SelectedLocationsToSkuFulfills(ScoreLocationsBySku(skuStats.ToSkus, excludeLocs), skuStats)
    End Function
    Private Function SelectedLocationsToSkuFulfills(ByVal selectedLocs As Locations, ByVal skuStats As SkuStatuses) As SkuFulfills
        ' Tracks row ids already handed out, so each SkuStatus row is matched to at most one unit.
        Dim usedRowIds As New Hashtable
        Dim skuFulfFinal As New SkuFulfills(1000)
        For Each loc As Location In selectedLocs
            For Each inv As Inventory In loc.InventoryToSend.Values
                ' One SkuFulfill per unit: a location sending 2 of A yields two entries, and with
                ' status rows 7 and 9 for A the first gets 7 and the second 9. A unit with no
                ' unused matching row keeps the default RowId.
                For cnt As Integer = 1 To inv.Quantity
                    Dim skuFulf As New SkuFulfill
                    skuFulf.Sku = inv.Sku
                    skuFulf.Location = loc
                    For Each skuStat As SkuStatus In skuStats
                        If skuStat.Sku.Code = inv.Sku.Code Then
                            If Not usedRowIds.Contains(skuStat.rowid) Then
                                skuFulf.RowId = skuStat.rowid
                                usedRowIds.Add(skuStat.rowid, skuStat.Sku.Code)
                                Exit For
                            End If


                        End If

                    Next
                    skuFulfFinal.Add(skuFulf)
                Next

            Next

        Next
        Return skuFulfFinal
    End Function
    Private Function RequestedSkusToInventorys(ByVal skus As Skus) As Inventorys
        Dim invs As New Inventorys
        ' Each Sku in the request stands for one unit, so repeated codes are counted: A, A, B
        ' becomes A:2 and B:1.
        For Each sku As Sku In skus

            If invs.Contains(sku.Code) Then
                Dim inv As Inventory = invs(sku.Code)
                inv.Quantity += 1
            Else
                Dim inv As New Inventory
                inv.Sku = sku
                inv.Quantity = 1
                invs.Add(inv)
            End If

        Next
        Return invs
    End Function
    Private Function RequestedSkusToInventorys(ByVal skuStats As SkuStatuses) As Inventorys
        Return RequestedSkusToInventorys(skuStats.ToSkus)
    End Function
End Class
