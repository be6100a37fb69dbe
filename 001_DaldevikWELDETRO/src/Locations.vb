' Typed ArrayList of Location with helpers for stock updates and ID lists.
Option Explicit On 
Public Class Locations
    Inherits ArrayList
    Public Overloads Sub Add(ByVal loc As Location)
        MyBase.Add(loc)
    End Sub
    Default Public Overloads Property Item(ByVal index As Integer) As Location
        Get
            Return CType(MyBase.Item(index), Location)
        End Get
        Set(ByVal Value As Location)
            MyBase.Item(index) = Value
        End Set
    End Property
    Public Overloads Sub Remove(ByVal loc As Location)
        MyBase.Remove(loc)
    End Sub

    ''' <summary>
    ''' Takes one unit of the inventory's sku from every location that holds it.
    ''' </summary>
    Public Sub DecrementInventory(ByVal inv As Inventory)
        For Each loc As Location In Me
            loc.DecrementInventory(inv)
        Next
    End Sub
  
    Public Function GetCommaSeparatedValues() As String
        If Me.Count = 0 Then
            Return ""
        End If
        Dim sb As New System.Text.StringBuilder(Me.Count)
        For Each loc As Location In Me
            sb.Append(loc.ID & ",")
        Next
        ' Drops the trailing comma, so IDs 3 and 8 give "3,8"; the empty case returns earlier
        ' because there would be no character to remove.
        sb.Remove(sb.Length - 1, 1)
        Return sb.ToString
    End Function
End Class
