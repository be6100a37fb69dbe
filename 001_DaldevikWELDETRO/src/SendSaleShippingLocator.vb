' Answers an order-creation message by reporting which store locations should send the requested
' SKUs, writing the reply into the incoming XmlDocument that XMLResponse returns whole. The
' constructor sizes SkusRequested from the item count. CreateResponse then loads the SKU codes,
' runs the inherited CreateResponsesElement and appends an order-acknowledgement carrying the
' order number and one item per inventory entry the scored locations are to send.
Option Strict On
Option Explicit On

Public Class SendSaleShippingLocator
    Inherits BaseMessage
    Implements IMessage
    Private Const ItemXPath As String = "//message/data/order-creation/items/item"
    Private Const idXPath As String = "//message/data/order-creation/order-number"
    Private _fulfillingLocator As FulfillingLocator
    Private _skusRequested As Skus

#Region "Properties"
    Public Property FulfillingLocator() As FulfillingLocator
        Get
            Return _fulfillingLocator
        End Get
        Set(ByVal value As FulfillingLocator)
            _fulfillingLocator = value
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
#End Region

    Public Sub New(ByVal xmlDoc As Xml.XmlDocument)
        MyBase.New(xmlDoc)
        SetInstanceVariables()
    End Sub

    Private Sub SetInstanceVariables()
        SkusRequested = New Skus(GetNumberOfRequestedSkus)
        FulfillingLocator = New FulfillingLocator
    End Sub
    Private Function GetNumberOfRequestedSkus() As Integer
        Return XMLDoc.SelectNodes(ItemXPath).Count
    End Function


    Private Sub LoadDataFromXMLDocument()
        Dim itemList As Xml.XmlNodeList = XMLDoc.SelectNodes(ItemXPath)
        For Each itemNode As Xml.XmlNode In itemList
            Dim itemSku As New Sku()
            ' The code comes from the sku attribute, not from the item text as in the availability
            ' message; an item without that attribute ends the load with a NullReferenceException.
            itemSku.Code = itemNode.Attributes("sku").Value
            SkusRequested.Add(itemSku)
        Next
    End Sub
    Private Sub CreateResponseElement()
        Dim responsesNode As Xml.XmlNode = XMLDoc.SelectSingleNode("//message/responses")
        Dim responseElement As Xml.XmlElement = XMLDoc.CreateElement("response")
        responsesNode.AppendChild(responseElement)
        Dim orderElement As Xml.XmlElement = XMLDoc.CreateElement("order-acknowledgement")
        responseElement.AppendChild(orderElement)
        Dim idAttribute As Xml.XmlAttribute = XMLDoc.CreateAttribute("id")
        ' The acknowledgement's id copies the text of the request's order-number element.
        idAttribute.Value = XMLDoc.SelectSingleNode(idXPath).InnerText
        orderElement.Attributes.Append(idAttribute)
        Dim itemsElement As Xml.XmlElement = XMLDoc.CreateElement("items")
        orderElement.AppendChild(itemsElement)


        ' A new locator replaces the one built in the constructor, so each call scores with a
        ' fresh instance.
        FulfillingLocator = New FulfillingLocator
        ' Locations are scored for the requested SKUs against the selling store's location loaded
        ' by Data.LoadLocation, and the InventoryToSend values of each returned location become
        ' item elements.
        For Each loc As Location In FulfillingLocator.ScoreLocationsBySku(SkusRequested, Data.LoadLocation(Description.SellingStore))
            For Each inv As Inventory In loc.InventoryToSend.Values
                Dim itemElement As Xml.XmlElement = XMLDoc.CreateElement("item")
                Dim skuAttribute As Xml.XmlAttribute = XMLDoc.CreateAttribute("sku")
                skuAttribute.Value = inv.Sku.Code
                itemElement.Attributes.Append(skuAttribute)
                ' The sku attribute names the item and the text names the location, so a location
                ' sending two SKUs yields two items with the same text.
                itemElement.InnerText = loc.ToString
                itemsElement.AppendChild(itemElement)
            Next
        Next
    End Sub

    Public Sub CreateResponse() Implements IMessage.CreateResponse
        LoadDataFromXMLDocument()
        ' CreateResponseElement appends under //message/responses, so the inherited
        ' CreateResponsesElement runs before it.
        CreateResponsesElement()
        CreateResponseElement()
    End Sub

    Public ReadOnly Property XMLResponse() As String Implements IMessage.XMLResponse
        Get
            Return XMLDoc.InnerXml
        End Get
    End Property
End Class
