' Pairs a sku with a unit count, for stock, requests or allocations.
Option Explicit On 
Public Class Inventory
    Public Sku As New Sku
    Public Quantity As Integer
   
End Class
