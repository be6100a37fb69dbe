Imports System.Xml

''' <summary>
''' Each test seeds stores and stock through TestDb, builds a request as an XML string, passes it to
''' MessageFactory.GetMessage, calls CreateResponse, then parses XMLResponse to check the result.
''' </summary>
Public Class MessageTests
    Inherits TestDb

    <Fact>
    Public Sub ShippingAvailabilityListsSkusInStockAtAnotherStore()
        ' Store 100 is the selling store, so its own S1 and S2 are not expected to count, and S3
        ' at store 12 has zero on hand, which leaves S2 as the only item expected back.
        AddStock(100, "55401", "S1", 4, "S2", 1)
        AddStock(12, "55402", "S2", 3, "S3", 0)
        Dim request As String = "<message><description><type>ItemLocator</type><format>shipping-availability-request</format>" &
            "<selling-store>100</selling-store></description><data><shipping-availability-request><items>" &
            "<item>S1</item><item>S2</item><item>S3</item></items></shipping-availability-request></data></message>"
        Dim msg As IMessage = MessageFactory.GetMessage(request)
        msg.CreateResponse()
        Dim response As New XmlDocument
        response.LoadXml(msg.XMLResponse)
        Dim items As XmlNodeList = response.SelectNodes("//message/responses/response/items/item")
        Assert.Equal(1, items.Count)
        Assert.Equal("S2", items(0).InnerText)
    End Sub

    <Fact>
    Public Sub OrderCreationAcknowledgesTheOrderWithALocationPerSku()
        ' S1 is ordered twice and store 15 holds 6 of it against 1 at store 12, while S2 is only
        ' at store 12. The acknowledgement is expected to name 15 for S1 and 12 for S2, with one
        ' item per distinct sku in request order.
        AddStock(100, "55401", "S1", 5)
        AddStock(12, "55402", "S1", 1, "S2", 4)
        AddStock(15, "60601", "S1", 6)
        Dim request As String = "<message><description><type>Order</type><format>order-creation</format>" &
            "<selling-store>100</selling-store></description><data><order-creation><order-number>W1001</order-number>" &
            "<items><item sku=""S1""/><item sku=""S1""/><item sku=""S2""/></items></order-creation></data></message>"
        Dim msg As IMessage = MessageFactory.GetMessage(request)
        msg.CreateResponse()
        Dim response As New XmlDocument
        response.LoadXml(msg.XMLResponse)
        Dim ack As XmlNode = response.SelectSingleNode("//message/responses/response/order-acknowledgement")
        Assert.Equal("W1001", ack.Attributes("id").Value)
        Dim items As XmlNodeList = ack.SelectNodes("items/item")
        Assert.Equal(2, items.Count)
        Assert.Equal("S1", items(0).Attributes("sku").Value)
        ' Only the leading "locnum:NN " is checked; the rest of the item text is not fixed by this
        ' test.
        Assert.StartsWith("locnum:15 ", items(0).InnerText)
        Assert.Equal("S2", items(1).Attributes("sku").Value)
        Assert.StartsWith("locnum:12 ", items(1).InnerText)
    End Sub

    <Fact>
    Public Sub OrderCreationsOnSeveralThreadsShareTheConnection()
        AddStock(100, "55401", "S1", 5)
        AddStock(12, "55402", "S1", 4)
        Dim request As String = "<message><description><type>Order</type><format>order-creation</format>" &
            "<selling-store>100</selling-store></description><data><order-creation><order-number>W1001</order-number>" &
            "<items><item sku=""S1""/></items></order-creation></data></message>"
        ' A concurrent bag lets the three threads add answers without a lock.
        Dim answers As New Collections.Concurrent.ConcurrentBag(Of String)
        ' Each thread sends the same order 1000 times, so three threads should give the 3000
        ' answers checked below.
        Dim send As Threading.ThreadStart = Sub()
                                                For i As Integer = 1 To 1000
                                                    Dim msg As IMessage = MessageFactory.GetMessage(request)
                                                    msg.CreateResponse()
                                                    answers.Add(msg.XMLResponse)
                                                Next
                                            End Sub
        Dim threads() As Threading.Thread = {New Threading.Thread(send), New Threading.Thread(send), New Threading.Thread(send)}
        For Each t As Threading.Thread In threads
            ' Background threads do not keep the test process alive if one of them hangs past its
            ' Join timeout.
            t.IsBackground = True
            t.Start()
        Next
        For Each t As Threading.Thread In threads
            ' Join returns False if a thread has not finished within 60 seconds, which fails the
            ' test instead of blocking it.
            Assert.True(t.Join(60000))
        Next
        Assert.Equal(3000, answers.Count)
        ' Store 12 is the only store besides the selling store that holds S1, so every answer must
        ' name it however the threads interleave.
        Assert.All(answers, Sub(answer) Assert.Contains("locnum:12 ", answer))
    End Sub
End Class
