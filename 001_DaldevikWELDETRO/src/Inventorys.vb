' Hashtable of Inventory keyed by sku code, so each code appears once; the typed Add, Item and
' Remove wrap the base table.
Option Explicit On 
Public Class Inventorys
    Inherits Hashtable
    Public Overloads Sub Add(ByVal i As Inventory)
        ' Hashtable.Add throws if the code is already present, so callers update Quantity on the
        ' existing entry instead.
        MyBase.Add(i.Sku.Code, i)
    End Sub
    Default Public Overloads Property Item(ByVal sku As String) As Inventory
        Get
            ' A missing code yields Nothing rather than an exception.
            Return CType(MyBase.Item(sku), Inventory)
        End Get
        Set(ByVal Value As Inventory)
            MyBase.Item(sku) = Value
        End Set
    End Property
    Public Overloads Sub Remove(ByVal sku As String)
        MyBase.Remove(sku)
    End Sub

    Public Sub New(ByVal capacity As Integer)
        MyBase.new(capacity)
        
    End Sub
    Public Sub New()
        MyBase.new()

    End Sub
    Public ReadOnly Property TotalQuantity() As Integer
        Get
            Dim total As Integer
            For Each i As Inventory In Me.Values
                total += i.Quantity
            Next
            Return total
        End Get
    End Property

    Public Function ToSkus() As Skus
        ' Expands counts into one cloned Sku per unit, so A:2 gives two separate A instances;
        ' TotalQuantity only sets the starting capacity.
        Dim skus As New Skus(TotalQuantity)
        For Each inv As Inventory In Me.Values
            For i As Integer = 1 To inv.Quantity
                skus.Add(inv.Sku.Clone)
            Next
        Next
        Return skus
    End Function
End Class
