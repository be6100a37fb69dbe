Option Explicit On 
''' <summary>
''' Inventorys and the locator key on the string in Code.
''' </summary>
Public Class Sku
    Private _code As String
    Public Property Code() As String
        Get
            Return _code
        End Get
        Set(ByVal Value As String)
            _code = Value
        End Set
    End Property
    ''' <summary>
    ''' A separate Sku with the same code; changing one leaves the other alone.
    ''' </summary>
    Public Function Clone() As Sku
        Dim toReturn As New Sku
        toReturn.Code = Me.Code
        Return toReturn
    End Function
End Class
