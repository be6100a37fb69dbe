Imports System.Xml

''' <summary>
''' Each test records an order with AddOrder, sends an order-status-change message, then reads back
''' the web_order_detail2 lines, the weldetro_status_info groups and the web_audit2 rows.
''' </summary>
Public Class StatusTests
    Inherits TestDb

    ''' <summary>
    ''' An order group on record at a store, with one open line per sku, row ids from 1.
    ''' </summary>
    Private Shared Sub AddOrder(ByVal order As String, ByVal store As Integer, ByVal ParamArray skus() As String)
        Exec("insert into weldetro_status_info (order_num, order_group, locnum, stat) values (?, ?, ?, ?)", order, 1, store, "processing")
        For i As Integer = 0 To skus.Length - 1
            ' Row ids run from 1 in argument order, so reading lines ordered by row_id gives back
            ' the skus as passed. Each line starts as "processing" at the same store as its group.
            Exec("insert into web_order_detail2 values (?, ?, ?, ?, ?, ?)", order, 1, i + 1, skus(i), "processing", store)
        Next
    End Sub

    Private Shared Function SendStatus(ByVal order As String, ByVal store As Integer, ByVal ParamArray skuAndStatus() As String) As XmlDocument
        Dim items As String = ""
        For i As Integer = 0 To skuAndStatus.Length - 1 Step 2
            ' Each sku and status pair becomes an item element and an item-status element with the
            ' same sku attribute. For example, ("S1", "picked") gives <item sku="S1"/><item-status
            ' sku="S1">picked</item-status>.
            items &= "<item sku=""" & skuAndStatus(i) & """/><item-status sku=""" & skuAndStatus(i) & """>" & skuAndStatus(i + 1) & "</item-status>"
        Next
        ' The group is always 1, matching AddOrder, and the store goes into
        ' transaction/fulfilling-store, where it is compared with the store on record.
        Dim msg As IMessage = MessageFactory.GetMessage("<message><description><type>Status</type><format>order-status-change</format></description>" &
            "<data><order-status-change id=""" & order & """ group=""1""><transaction><fulfilling-store>" & store & "</fulfilling-store></transaction>" &
            "<items>" & items & "</items></order-status-change></data></message>")
        msg.CreateResponse()
        Dim response As New XmlDocument
        response.LoadXml(msg.XMLResponse)
        Return response
    End Function

    Private Shared Function Lines(ByVal order As String) As String
        ' Rows read as sku:group:status:store, so "S1:1:picked:12" is S1 in group 1, picked, at
        ' store 12.
        Return Table("select sku, order_group, item_status, order_fulfill from web_order_detail2 where order_num = ? order by row_id", order)
    End Function

    Private Shared Function Groups(ByVal order As String) As String
        Return Table("select order_group, stat, locnum from weldetro_status_info where order_num = ? order by order_group", order)
    End Function

    ''' <summary>
    ''' Values within a row are joined by colons and rows by spaces, with the trailing space
    ''' trimmed. No rows gives an empty string.
    ''' </summary>
    Private Shared Function Table(ByVal sql As String, ByVal order As String) As String
        Dim text As String = ""
        For Each row As DataRow In Rows(sql, order).Rows
            text &= String.Join(":", row.ItemArray) & " "
        Next
        Return text.Trim()
    End Function

    <Fact>
    Public Sub StatusChangeFromTheStoreOnRecordUpdatesLinesGroupAndAudit()
        AddOrder("O1", 12, "S1", "S2")
        Dim response As XmlDocument = SendStatus("O1", 12, "S1", "picked", "S2", "shipped")
        ' Both lines take their new status, and the group is expected to read "shipped" for picked
        ' plus shipped.
        Assert.Equal("S1:1:picked:12 S2:1:shipped:12", Lines("O1"))
        Assert.Equal("1:shipped:12", Groups("O1"))
        ' One audit row is expected for each changed line.
        Assert.Equal(2, Rows("select * from web_audit2 where order_num = ? and locnum = ?", "O1", 12).Rows.Count)
        Dim ack As XmlNode = response.SelectSingleNode("//message/responses/response/order-status-acknowledgement")
        Assert.Equal("O1", ack.Attributes("id").Value)
        Assert.Equal("1", ack.Attributes("group").Value)
    End Sub

    <Fact>
    Public Sub StatusChangeFromAnotherStoreWritesNothing()
        AddOrder("O1", 12, "S1")
        ' Store 15 is not the store on record for O1, so nothing is expected to change and no
        ' responses element is written.
        Dim response As XmlDocument = SendStatus("O1", 15, "S1", "shipped")
        Assert.Equal("S1:1:processing:12", Lines("O1"))
        Assert.Equal("1:processing:12", Groups("O1"))
        Assert.Equal(0, Rows("select * from web_audit2").Rows.Count)
        Assert.Null(response.SelectSingleNode("//message/responses"))
    End Sub

    <Fact>
    Public Sub StatusChangeForASkuWithNoOpenLineIsNotAcknowledged()
        AddOrder("O1", 12, "S1")
        ' S9 has no line in O1, so the existing line stays as it was and the reply has no
        ' responses element.
        Dim response As XmlDocument = SendStatus("O1", 12, "S9", "shipped")
        Assert.Equal("S1:1:processing:12", Lines("O1"))
        Assert.Null(response.SelectSingleNode("//message/responses"))
    End Sub

    <Fact>
    Public Sub OutOfStockLinesMovedToOneStoreStayInTheirGroup()
        AddStock(12, "55402", "S1", 5, "S2", 5)
        AddStock(15, "60601", "S1", 9, "S2", 9)
        AddStock(20, "10001", "S1", 1, "S2", 1)
        AddOrder("O1", 12, "S1", "S2")
        ' Store 15 shipped this order's S1 before, so it is not asked again.
        Exec("insert into web_audit2 (order_num, row_id, sku, locnum, action_app, item_status) values (?, ?, ?, ?, ?, ?)", "O1", 1, "S1", 15, "process_hist", "shipped")
        ' Store 12 reports both skus out of stock. Store 20 holds one of each, so both lines are
        ' expected to move there together, keeping group 1, which becomes "notsent" at store 20.
        SendStatus("O1", 12, "S1", "out of stock", "S2", "out of stock")
        Assert.Equal("S1:1:processing:20 S2:1:processing:20", Lines("O1"))
        Assert.Equal("1:notsent:20", Groups("O1"))
    End Sub

    <Fact>
    Public Sub OutOfStockLinesMovedToTwoStoresGetNewGroups()
        AddStock(15, "60601", "S1", 2)
        AddStock(20, "10001", "S2", 1)
        AddOrder("O1", 12, "S1", "S2")
        SendStatus("O1", 12, "S1", "out of stock", "S2", "out of stock")
        ' S1 is only at store 15 and S2 only at store 20, so the lines split. Group 1 is marked
        ' "out of stk" at store 12, and new groups 2 and 3 are numbered in line order, each
        ' "notsent" at its new store, while the lines return to "processing".
        Assert.Equal("S1:2:processing:15 S2:3:processing:20", Lines("O1"))
        Assert.Equal("1:out of stk:12 2:notsent:15 3:notsent:20", Groups("O1"))
    End Sub

    <Fact>
    Public Sub GroupStatusFoldsTheLineStatuses()
        ' Each case holds the status sent for S1, the status sent for S2, and the expected group
        ' status. For example, hold with complete gives complete, and cancelled with notsent gives
        ' processing.
        Dim cases As String()() = {
            New String() {"acknowledged", "picked", "acknowledged"},
            New String() {"hold", "reserved", "hold"},
            New String() {"acknowledged", "hold", "acknowledged"},
            New String() {"hold", "complete", "complete"},
            New String() {"complete", "shipped", "shipped"},
            New String() {"cancelled", "notsent", "processing"}}
        For i As Integer = 0 To cases.Length - 1
            ' A distinct order number per case keeps the cases apart, because the tables are only
            ' cleared once for the whole test.
            Dim order As String = "F" & i
            AddOrder(order, 12, "S1", "S2")
            SendStatus(order, 12, "S1", cases(i)(0), "S2", cases(i)(1))
            Assert.Equal("1:" & cases(i)(2) & ":12", Groups(order))
        Next
    End Sub
End Class
