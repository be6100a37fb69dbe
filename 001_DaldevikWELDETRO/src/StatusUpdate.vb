''' <summary>
''' Applies an order-status change and acknowledges it. CreateResponse reads the order id, group,
''' fulfilling store and each item-status, folding their statuses into GroupStatus, which starts at
''' Processing. OutOfStock, Acknowledged and Complete always overwrite it. Hold overwrites all but
''' Acknowledged and OutOfStock, and Processing, Picked, Reserved and Shipped also spare Hold. After
''' Data.VerifyCurrentLoc passes, row IDs, web tables, status table and reassignment run in that
''' order, and the first failure stops the rest. Reassignment marks OutOfStock items NotSent and
''' scores them with Data.GetExcludeLocs locations. When all are fulfilled at one location, the
''' group is kept; otherwise each change of location opens a new group.
''' </summary>
Public Class StatusUpdate
    Inherits BaseMessage
    Implements IMessage

    Private _orderNum As String
    Private _orderGroup As String
    Private _locnum As Integer
    Private _groupstat As WELDETROGlobals.OrderStatus
    Private _skusUpdated As SkuStatuses
    Private _fulfillingLocator As FulfillingLocator


    Private Const XPATHRootNode As String = "//message/data/order-status-change"
    Private Const XPATHItem As String = "//message/data/order-status-change/items/item"
    Private Const XPATHItemStatus As String = "//message/data/order-status-change/items/item-status"

#Region "Properties"
    Public Property FulfillingLocator() As FulfillingLocator
        Get
            Return _fulfillingLocator
        End Get
        Set(ByVal value As FulfillingLocator)
            _fulfillingLocator = value
        End Set
    End Property
    Public Property SkusUpdated() As SkuStatuses
        Get
            Return _skusUpdated
        End Get
        Set(ByVal value As SkuStatuses)
            _skusUpdated = value
        End Set
    End Property

    Public Property OrderNumber() As String
        Get
            Return _orderNum
        End Get
        Set(ByVal value As String)
            _orderNum = value
        End Set
    End Property

    Public Property OrderGroup() As String
        Get
            Return _orderGroup
        End Get
        Set(ByVal value As String)
            _orderGroup = value
        End Set
    End Property

    Public Property Locnum() As Integer
        Get
            Return _locnum
        End Get
        Set(ByVal value As Integer)
            _locnum = value
        End Set
    End Property
    Public Property GroupStatus() As WELDETROGlobals.OrderStatus
        Get
            Return _groupstat
        End Get
        Set(ByVal value As WELDETROGlobals.OrderStatus)
            _groupstat = value
        End Set
    End Property


#End Region
    Public Sub New(ByVal xmlDoc As Xml.XmlDocument)
        MyBase.New(xmlDoc)
        SetInstanceVariables()
    End Sub
    Public Sub New()

    End Sub
    Public ReadOnly Property XMLResponse() As String Implements IMessage.XMLResponse
        Get
            Return XMLDoc.InnerXml
        End Get
    End Property

    Public Sub CreateResponse() Implements IMessage.CreateResponse
        LoadDataFromXMLDocument()
        If Data.VerifyCurrentLoc(Me) Then
            ' The acknowledgement below is appended only when the updates succeed.
            If Not PerformDatabaseUpdates() Then
                Exit Sub
            End If
            CreateResponsesElement()
            CreateResponseElement()
        End If
    End Sub


    Private Sub SetInstanceVariables()
        SkusUpdated = New SkuStatuses(GetNumberOfUpdatedSkus)
        FulfillingLocator = New FulfillingLocator
    End Sub
    Private Function GetNumberOfUpdatedSkus() As Integer
        Return XMLDoc.SelectNodes(XPATHItem).Count
    End Function


    Private Sub LoadDataFromXMLDocument()
        OrderNumber = GetOrderID()
        OrderGroup = GetGroup()
        Locnum = GetLocnum()
        Dim itemStatusList As Xml.XmlNodeList = XMLDoc.SelectNodes(XPATHItemStatus)
        GroupStatus = WELDETROGlobals.OrderStatus.Processing
        For Each itemNode As Xml.XmlNode In itemStatusList
            Dim itemStatus As New SkuStatus
            itemStatus.Stat = WELDETROGlobals.GetOrderStatus(itemNode.InnerText)
            itemStatus.Sku.Code = itemNode.Attributes("sku").Value
            SetGroupStatus(itemStatus)
            SkusUpdated.Add(itemStatus)
        Next
    End Sub
    Private Sub CreateResponseElement()
        Dim responsesNode As Xml.XmlNode = XMLDoc.SelectSingleNode("//message/responses")
        Dim responseElement As Xml.XmlElement = XMLDoc.CreateElement("response")
        responsesNode.AppendChild(responseElement)
        Dim statusElement As Xml.XmlElement = XMLDoc.CreateElement("order-status-acknowledgement")
        responseElement.AppendChild(statusElement)
        Dim idAttribute As Xml.XmlAttribute = XMLDoc.CreateAttribute("id")
        Dim groupAttribute As Xml.XmlAttribute = XMLDoc.CreateAttribute("group")
        idAttribute.Value = GetOrderID()
        statusElement.Attributes.Append(idAttribute)
        groupAttribute.Value = GetGroup()
        statusElement.Attributes.Append(groupAttribute)
    End Sub
    Private Function GetOrderID() As String
        Return XMLDoc.SelectSingleNode(XPATHRootNode).Attributes("id").InnerText
    End Function

    Private Function GetGroup() As String
        Return XMLDoc.SelectSingleNode(XPATHRootNode).Attributes("group").InnerText
    End Function


    Private Function GetLocnum() As Integer
        Return CInt(XMLDoc.SelectSingleNode(XPATHRootNode & "/transaction/fulfilling-store").InnerText)
    End Function


    Private Function PerformDatabaseUpdates() As Boolean
        If Not Data.AssignRowIDs(Me) Then
            Return False
        End If
        If Not Data.UpdateWebTables(Me) Then
            Return False
        End If
        If Not Data.UpdateStatusTable(Me) Then
            Return False
        End If
        If Not FindFulfillmentLocationsForOutOfStockItems() Then
            Return False
        End If
        Return True
    End Function


    Private Sub SetGroupStatus(ByVal s As SkuStatus)
        Select Case s.Stat
            Case WELDETROGlobals.OrderStatus.OutOfStock
                GroupStatus = s.Stat
            Case WELDETROGlobals.OrderStatus.Processing
                Select Case GroupStatus
                    Case WELDETROGlobals.OrderStatus.Acknowledged
                    Case WELDETROGlobals.OrderStatus.OutOfStock
                    Case WELDETROGlobals.OrderStatus.Hold
                    Case Else
                        GroupStatus = s.Stat
                End Select
            Case WELDETROGlobals.OrderStatus.Acknowledged
                GroupStatus = s.Stat
            Case WELDETROGlobals.OrderStatus.Picked
                Select Case GroupStatus
                    Case WELDETROGlobals.OrderStatus.Acknowledged
                    Case WELDETROGlobals.OrderStatus.OutOfStock
                    Case WELDETROGlobals.OrderStatus.Hold
                    Case Else
                        GroupStatus = s.Stat
                End Select
            Case WELDETROGlobals.OrderStatus.Hold
                Select Case GroupStatus
                    Case WELDETROGlobals.OrderStatus.Acknowledged
                    Case WELDETROGlobals.OrderStatus.OutOfStock
                    Case Else
                        GroupStatus = s.Stat
                End Select
            Case WELDETROGlobals.OrderStatus.Complete
                GroupStatus = s.Stat
            Case WELDETROGlobals.OrderStatus.Reserved
                Select Case GroupStatus
                    Case WELDETROGlobals.OrderStatus.Acknowledged
                    Case WELDETROGlobals.OrderStatus.OutOfStock
                    Case WELDETROGlobals.OrderStatus.Hold
                    Case Else
                        GroupStatus = s.Stat
                End Select
            Case WELDETROGlobals.OrderStatus.Shipped
                Select Case GroupStatus
                    Case WELDETROGlobals.OrderStatus.Acknowledged
                    Case WELDETROGlobals.OrderStatus.OutOfStock
                    Case WELDETROGlobals.OrderStatus.Hold
                    Case Else
                        GroupStatus = s.Stat
                End Select
        End Select
    End Sub


    Private Function FindFulfillmentLocationsForOutOfStockItems() As Boolean
        'Update A Status And Find a New Place For Out of StocK
        Dim availableSkusToSend As New Skus(SkusUpdated.Count)
        Dim availableItemsToSend As New SkuStatuses(SkusUpdated.Count)
        Dim itemStatus As SkuStatus
        For Each itemStatus In SkusUpdated
            If itemStatus.Stat = WELDETROGlobals.OrderStatus.OutOfStock Then
                'Set Available Items To Send (Item and Status)
                availableSkusToSend.Add(itemStatus.Sku)
                itemStatus.Stat = WELDETROGlobals.OrderStatus.NotSent
                availableItemsToSend.Add(itemStatus)
            End If
        Next

        Dim excludeLocations As Locations = Data.GetExcludeLocs(OrderNumber, OrderGroup)
        Dim fulFillsNeeded As SkuFulfills
        If availableSkusToSend.Count > 0 Then
            FulfillingLocator = New FulfillingLocator
        End If
        fulFillsNeeded = FulfillingLocator.ScoreLocationsBySku(availableItemsToSend, excludeLocations)
        If (availableSkusToSend.Count = fulFillsNeeded.Count) And fulFillsNeeded.AllSkuFulfillInSameLocation Then
            If Not Data.UpdateWebTables(fulFillsNeeded, WELDETROGlobals.OrderStatus.NotSent, CInt(OrderGroup), OrderNumber, fulFillsNeeded.Item(0).Location.ID) Then
                Return False
            End If
            If Not Data.UpdateStatusTable(WELDETROGlobals.OrderStatus.NotSent, CInt(OrderGroup), OrderNumber, fulFillsNeeded.Item(0).Location.ID) Then
                Return False
            End If
        Else
            Dim prevLoc As Integer = -1
            Dim newGroup As Integer
            For Each fulfill As SkuFulfill In fulFillsNeeded
                If fulfill.Location.ID <> prevLoc Then
                    newGroup = Data.GetNextOrderGroup(OrderNumber)
                    prevLoc = fulfill.Location.ID
                    If Not Data.UpdateStatusTable(WELDETROGlobals.OrderStatus.NotSent, newGroup, OrderNumber, fulfill.Location.ID) Then
                        Return False
                    End If
                End If
                If Not Data.UpdateWebTables(fulfill, WELDETROGlobals.OrderStatus.NotSent, newGroup, OrderNumber, fulfill.Location.ID) Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

End Class
