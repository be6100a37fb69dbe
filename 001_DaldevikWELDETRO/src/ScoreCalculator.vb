' Scores a location against a remaining request. It adds an inventory term for each requested sku
' the location holds, an all-items term and an item-count bonus, then a distribution-center bonus
' when the total is not zero. The weights come from appSettings at construction, and
' LoadAppConfigValues can be called again to reread them. A zero score tells FulfillingLocator to
' stop selecting locations.
Option Explicit On 
Imports System.Configuration
Public Class ScoreCalculator

    Private UseInventory As Boolean = False
    Private Inventory_Multiplier As Decimal
    Private Inventory_MinimumInventory As Integer
    Private Inventory_MaximumInventory As Integer
    Private AllItems As Boolean = False
    Private AllItems_Value As Double
    Private DCLocation_StoreNumber As Integer
    Private DCLocation_Multiplier As Double
    Private DCLocation_Weight As Double
    Private Distance_BaseValue As Integer
    Private Distance_Denominator As Double
    Private Distance_MaximumMiles As Double
    Private Distance_MinimumMiles As Double
    Private Distance_Weight As Double
    Private ItemBonus As Boolean = False
    Private ItemBonus_BaseValue As Integer = 0
    Public Sub New()
        LoadAppConfigValues()
    End Sub
    ''' <summary>
    ''' Only numeric settings are applied, and a missing or non-numeric value leaves the field's
    ''' default. The flag settings are numeric too: "0" converts to False and any other number to
    ''' True.
    ''' </summary>
    Public Sub LoadAppConfigValues()
        Dim setting As String
        setting = ConfigurationSettings.AppSettings("ItemBonus")
        If IsNumeric(setting) Then
            ItemBonus = setting
        End If
        setting = ConfigurationSettings.AppSettings("ItemBonus_BaseValue")
        If IsNumeric(setting) Then
            ItemBonus_BaseValue = setting
        End If
        setting = ConfigurationSettings.AppSettings("AllItems")
        If IsNumeric(setting) Then
            AllItems = setting
        End If
        setting = ConfigurationSettings.AppSettings("AllItems_Value")
        If IsNumeric(setting) Then
            AllItems_Value = setting
        End If
        setting = ConfigurationSettings.AppSettings("Inventory")
        If IsNumeric(setting) Then
            UseInventory = setting
        End If
        setting = ConfigurationSettings.AppSettings("Inventory_Multiplier")
        If IsNumeric(setting) Then
            Inventory_Multiplier = setting
        End If
        setting = ConfigurationSettings.AppSettings("Inventory_MinimumInventory")
        If IsNumeric(setting) Then
            Inventory_MinimumInventory = setting
        End If
        setting = ConfigurationSettings.AppSettings("Inventory_MaximumInventory")
        If IsNumeric(setting) Then
            Inventory_MaximumInventory = setting
        End If
        setting = ConfigurationSettings.AppSettings("DCLocation_StoreNumber")
        If IsNumeric(setting) Then
            DCLocation_StoreNumber = setting
        End If
        setting = ConfigurationSettings.AppSettings("DCLocation_Multiplier")
        If IsNumeric(setting) Then
            DCLocation_Multiplier = setting
        End If
        setting = ConfigurationSettings.AppSettings("DCLocation_Weight")
        If IsNumeric(setting) Then
            DCLocation_Weight = setting
        End If

    End Sub

    Public Function GetScore(ByVal loc As Location, ByVal reqInv As Inventorys, ByVal sourceLocation As Location) As Double
        Return Me.GetScore(loc, reqInv, sourceLocation.ZipCode)
    End Function
    Public Function GetScore(ByVal loc As Location, ByVal reqInv As Inventorys, ByVal sourceZipCode As String) As Double
        Dim totalScore As Double
        For Each inv As Inventory In loc.Inventorys.Values
            ' Only skus still needed count, so stock that earlier passes already covered adds
            ' nothing.
            If reqInv(inv.Sku.Code).Quantity > 0 Then
                totalScore += ScoreInventory(loc, inv)
            End If
        Next
        totalScore += Me.ScoreAllItems(loc, reqInv)
        totalScore += Me.ScoreItemBonus(loc)

        ' Returning 0 before the distribution-center bonus means that bonus alone can never make a
        ' location selectable.
        If totalScore = 0 Then
            Return 0
        End If
        totalScore += Me.ScoreDCLocation(loc)

        Return totalScore
    End Function


    Private Function ScoreAllItems(ByRef loc As Location, ByRef invs As Inventorys) As Double
        Dim score As Double = 0

        If Not Me.AllItems Then
            Return Me.AllItems_Value
        End If
        ' With the flag on, the value is earned only when the location holds strictly more than
        ' every remaining requested quantity.
        If CompareInventoryQuantity(loc.Inventorys, invs) Then
            score = Me.AllItems_Value
        End If
        Return score

    End Function
    Private Function ScoreInventory(ByRef loc As Location, ByRef inv As Inventory) As Double
        Dim quantity As Integer
        Dim score As Double = 0
        quantity = 0
        If Not Me.UseInventory Then
            Return score
        End If
        ' Clamps the held quantity to the configured range before weighting: with minimum 1,
        ' maximum 10 and multiplier 2, holding 0 scores 2, holding 4 scores 8 and holding 25
        ' scores 20. The maximum test runs last, so it wins if the minimum exceeds it.
        If inv.Quantity < Me.Inventory_MinimumInventory Then
            quantity = Me.Inventory_MinimumInventory
        Else
            quantity = inv.Quantity
        End If

        If inv.Quantity > Me.Inventory_MaximumInventory Then
            quantity = Me.Inventory_MaximumInventory
        End If
        score = quantity * Me.Inventory_Multiplier
        Return score

    End Function
    Private Function ScoreItemBonus(ByRef loc As Location) As Double
        If Not Me.ItemBonus Then
            Return Me.ItemBonus_BaseValue
        End If
        ' Gives one bonus per distinct code in the table, including codes that allocation has
        ' lowered to 0, so three codes with base value 5 give 15.
        Return loc.Inventorys.Count * Me.ItemBonus_BaseValue

    End Function
    Private Function ScoreDCLocation(ByRef loc As Location) As Double
        Dim score As Double = 0
        ' Example: multiplier 2 and weight 10 give a bonus of 20, only to the location whose ID
        ' equals the configured store number.
        If loc.ID = Me.DCLocation_StoreNumber Then
            score = Me.DCLocation_Multiplier * Me.DCLocation_Weight
        End If
        Return score

    End Function
    ''' <summary>
    ''' Example: a request of A:2 is met by stock A:3 but not by A:2. A requested code the location
    ''' lacks fails only if its remaining quantity is above 0.
    ''' </summary>
    Private Function CompareInventoryQuantity(ByVal invs As Inventorys, ByVal invToTest As Inventorys) As Boolean
        For Each inv As Inventory In invToTest.Values
            If invs.Contains(inv.Sku.Code) Then
                If invs(inv.Sku.Code).Quantity <= invToTest(inv.Sku.Code).Quantity Then
                    Return False
                End If
            Else
                If invToTest(inv.Sku.Code).Quantity > 0 Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function
End Class
