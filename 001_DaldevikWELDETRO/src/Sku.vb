Option Explicit On 
''' <summary>
''' Inventorys and the locator key on the string in a.
''' </summary>
Public Class Sku
    Private _sku As String
    Public Property a() As String
        Get
            Return _sku
        End Get
        Set(ByVal Value As String)
            _sku = Value
        End Set
    End Property
    ''' <summary>
    ''' A separate Sku with the same code; changing one leaves the other alone.
    ''' </summary>
    Public Function Clone() As Sku
        Dim toReturn As New Sku
        toReturn.a = Me.a
        Return toReturn
    End Function
End Class
