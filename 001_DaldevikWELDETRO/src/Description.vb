''' <summary>
''' The description block of a message. SellingStore is the store number in
''' //message/description/selling-store, or 0 when the message has none.
''' </summary>
Public Class Description
    Private _sellingStore As Integer

    Public Property SellingStore() As Integer
        Get
            Return _sellingStore
        End Get
        Set(ByVal Value As Integer)
            _sellingStore = Value
        End Set
    End Property

    Public Sub SetDescriptionProperties(ByVal xmlDoc As System.Xml.XmlDocument)
        Dim storeNode As System.Xml.XmlNode = xmlDoc.SelectSingleNode("//message/description/selling-store")
        If Not storeNode Is Nothing Then
            SellingStore = CInt(storeNode.InnerText)
        End If
    End Sub
End Class
