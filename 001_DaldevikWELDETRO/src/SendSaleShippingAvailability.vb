''' <summary>
''' Answers a shipping-availability request by writing the reply into the request's own XmlDocument,
''' which XMLResponse returns whole. The constructor sizes SkusRequested from the count of item
''' nodes. CreateResponse then takes each item's inner XML as a SKU code and passes those SKUs and
''' the selling store to Data.LookupProductExistence, whose result becomes SkusAvailable. It then
''' runs the inherited CreateResponsesElement and appends response/items under //message/responses,
''' with one item per available code. Each further CreateResponse call adds the requested SKUs again
''' and appends another response.
''' </summary>
Public Class SendSaleShippingAvailability
    Inherits BaseMessage
    Implements IMessage
    Private Const ItemXPath As String = "//message/data/shipping-availability-request/items/item"
    Private _skusRequested As Skus
    Private _skusAvailable As Skus

    Public Property SkusAvailable() As Skus
        Get
            Return _skusAvailable
        End Get
        Set(ByVal value As Skus)
            _skusAvailable = value
        End Set
    End Property

    Public Property SkusRequested() As Skus
        Get
            Return _skusRequested
        End Get
        Set(ByVal value As Skus)
            _skusRequested = value
        End Set
    End Property

    Public Sub New(ByVal xmlDoc As Xml.XmlDocument)
        MyBase.new(xmlDoc)
        SetInstanceVariables()
    End Sub


    Private Sub GetData()
        SkusAvailable = Data.LookupProductExistence(SkusRequested, Description.SellingStore)
    End Sub
    Private Sub CreateResponseElement()
        Dim responsesNode As Xml.XmlNode = XMLDoc.SelectSingleNode("//message/responses")
        Dim responseElement As Xml.XmlElement = XMLDoc.CreateElement("response")
        responsesNode.AppendChild(responseElement)
        Dim itemsElement As Xml.XmlElement = XMLDoc.CreateElement("items")
        responseElement.AppendChild(itemsElement)
        For Each availableSku As Sku In SkusAvailable
            Dim item As Xml.XmlElement = XMLDoc.CreateElement("item")
            item.InnerXml = availableSku.Code
            itemsElement.AppendChild(item)
        Next
    End Sub
    Private Sub SetInstanceVariables()
        SkusRequested = New Skus(GetNumberOfRequestedSkus)
    End Sub


    Private Function GetNumberOfRequestedSkus() As Integer
        Return XMLDoc.SelectNodes(ItemXPath).Count
    End Function


    Private Sub LoadDataFromXMLDocument()
        Dim itemList As Xml.XmlNodeList = XMLDoc.SelectNodes(ItemXPath)
        For Each itemNode As Xml.XmlNode In itemList
            Dim item As New Sku
            item.Code = itemNode.InnerXml
            SkusRequested.Add(item)
        Next
    End Sub

    Public Sub CreateResponse() Implements IMessage.CreateResponse
        LoadDataFromXMLDocument()
        GetData()
        CreateResponsesElement()
        CreateResponseElement()
    End Sub

    Public ReadOnly Property XMLResponse() As String Implements IMessage.XMLResponse
        Get
            Return XMLDoc.InnerXml
        End Get
    End Property
End Class
