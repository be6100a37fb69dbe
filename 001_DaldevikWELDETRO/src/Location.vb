' Describes a stocking location: its identity, zip code, scoring inputs and score, plus two
' sku-keyed tables. Inventorys holds the stock on hand, which scoring reads and allocation lowers.
' InventoryToSend collects the amounts FulfillingLocator assigns to this location. The
' DecrementInventory overloads all reduce the on-hand table by one unit, looked up by sku code.
Option Explicit On 
Public Class Location
    Public Inventorys As Inventorys
    ''' <summary>
    ''' Only the capacity constructor creates this table.
    ''' </summary>
    Public InventoryToSend As Inventorys

    Private _zip As String
    Public Property ZipCode() As String
        Get
            Return _zip
        End Get
        Set(ByVal Value As String)
            _zip = Value
        End Set
    End Property
    Private _iD As Integer
    Public Property ID() As Integer
        Get
            Return _iD
        End Get
        Set(ByVal Value As Integer)
            _iD = Value
        End Set
    End Property
    Private _isDC As Boolean
    Public Property IsDC() As Boolean
        Get
            Return _isDC
        End Get
        Set(ByVal Value As Boolean)
            _isDC = Value
        End Set
    End Property
    Private _distance As Integer
    Public Property Distance() As Integer
        Get
            Return _distance
        End Get
        Set(ByVal Value As Integer)
            _distance = Value
        End Set
    End Property
    Private _fulfillmentHistoryRating As Integer
    Public Property FulfillmentHistoryRating() As Integer
        Get
            Return _fulfillmentHistoryRating
        End Get
        Set(ByVal Value As Integer)
            _fulfillmentHistoryRating = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by FulfillingLocator from ScoreCalculator and read by LocationComparer when ranking.
    ''' </summary>
    Private _score As Double
    Public Property Score() As Double
        Get
            Return _score
        End Get
        Set(ByVal Value As Double)
            _score = Value
        End Set
    End Property
    Public Overrides Function ToString() As String
        Return "locnum:" & Me.ID.ToString & " score:" & Me.Score.ToString
    End Function

    Public Sub DecrementInventory(ByVal inv As Inventory)
        DecrementInventory(inv.Sku.Code)
    End Sub
    Public Sub DecrementInventory(ByVal sku As Sku)
        DecrementInventory(sku.Code)
    End Sub
    ''' <summary>
    ''' Codes not held are ignored. A quantity of 1 or less removes the entry, so stock 3 becomes 2,
    ''' while stock 1 disappears and no longer counts toward Inventorys.Count.
    ''' </summary>
    Public Sub DecrementInventory(ByVal sku As String)
        If Me.Inventorys.Contains(sku) Then
            Debug.WriteLine("DecrementInventory " & Me.ToString)
            If Me.Inventorys(sku).Quantity > 1 Then
                Me.Inventorys(sku).Quantity -= 1
            Else
                Me.Inventorys.Remove(sku)
            End If
        End If
    End Sub
    Public Sub New(ByVal approxNumberOfInventoryItems As Integer)
        Me.Inventorys = New Inventorys(approxNumberOfInventoryItems)
        Me.InventoryToSend = New Inventorys(approxNumberOfInventoryItems)
    End Sub
    Public Sub New()
        Me.Inventorys = New Inventorys()

    End Sub
End Class
