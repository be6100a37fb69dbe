' Defines typed ArrayList collections for skus, sku statuses and sku fulfillments, plus a shared
' Data class that reads stock, store and zip data and writes order status and audit rows over one
' shared ODBC connection. On the read side, LookupProductExistence finds which skus are stocked
' away from the selling store, LoadLocations groups stock rows into Location objects, and
' GetGeoGraphicLocation turns a zip into coordinates. On the write side, AssignRowIDs fills each
' SkuStatus with a web_order_detail2 row id. The UpdateWebTables overloads then update those rows
' by row id and add web_audit2 rows, and UpdateStatusTable updates or inserts the
' weldetro_status_info row. Each method opens the connection if it is closed; the location,
' existence and zip lookups also serialize on one lock.
Imports System.Text

''' <summary>
''' List of SkuFulfill entries, used to tell whether a set of fulfillments comes from a single
''' store.
''' </summary>
Public Class SkuFulfills
    Inherits ArrayList
    Public Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub
    ''' <summary>
    ''' Typed wrapper over ArrayList.Add, so callers pass SkuFulfill values rather than Object.
    ''' </summary>
    Public Function Add(ByVal value As SkuFulfill) As Integer
        MyBase.Add(value)
    End Function
    Default Public Property Item(ByVal index As Integer) As SkuFulfill
        Get
            Return CType(MyBase.Item(index), SkuFulfill)
        End Get
        Set(ByVal Value As SkuFulfill)
            MyBase.Item(index) = value
        End Set
    End Property
    ''' <summary>
    ''' True when the list is not empty and every entry has the same Location.ID as the first one.
    ''' For example, IDs 5, 5, 5 give True and 5, 7 give False. An empty list gives False, not True.
    ''' </summary>
    Public ReadOnly Property AllSkuFulfillInSameLocation() As Boolean
        Get
            If Count = 0 Then
                Return False
            End If
            ' The first entry sets the reference ID; the loop also checks that first entry against
            ' itself, which always matches.
            Dim locid As Integer = Item(0).Location.ID
            Dim sfill As SkuFulfill
            For Each sfill In Me
                If locid <> sfill.Location.ID Then
                    Return False
                End If
            Next
            Return True
        End Get
    End Property

End Class
''' <summary>
''' Typed list of Sku, filled by ToSkus and LookupProductExistence and read by LoadLocations.
''' </summary>
Public Class Skus
    Inherits ArrayList

    Public Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub


    Public Function Add(ByVal value As Sku) As Integer
        MyBase.Add(value)
    End Function

    Default Public Property Item(ByVal index As Integer) As Sku
        Get
            Return CType(MyBase.Item(index), Sku)
        End Get
        Set(ByVal Value As Sku)
            MyBase.Item(index) = Value
        End Set
    End Property


End Class
''' <summary>
''' Pairs a sku with its requested status and the web_order_detail2 row it applies to. AssignRowIDs
''' sets rowid, and the UpdateWebTables overloads use it to pick the row to update.
''' </summary>
Public Class SkuStatus
    ''' <summary>
    ''' Starts with a Sku instance so Sku.Code can be read or set before a sku is assigned.
    ''' </summary>
    Private _sku As Sku = New Sku
    Private _stat As WELDETROGlobals.OrderStatus
    Private _rowid As Integer

    Public Property Sku() As Sku
        Get
            Return _sku
        End Get
        Set(ByVal Value As Sku)
            _sku = Value
        End Set
    End Property

    Public Property Stat() As WELDETROGlobals.OrderStatus
        Get
            Return _stat
        End Get
        Set(ByVal Value As WELDETROGlobals.OrderStatus)
            _stat = Value
        End Set
    End Property

    Public Property rowid() As Integer
        Get
            Return _rowid
        End Get
        Set(ByVal Value As Integer)
            _rowid = Value
        End Set
    End Property


End Class
''' <summary>
''' One unit of a sku sent from Location, on the web_order_detail2 line RowId.
''' </summary>
Public Class SkuFulfill
    ''' <summary>
    ''' Starts with a Sku instance so callers can set Sku.Code directly on a new fulfillment.
    ''' </summary>
    Private _sku As Sku = New Sku
    Private _location As Location
    Private _rowId As Integer

    Public Property Sku() As Sku
        Get
            Return _sku
        End Get
        Set(ByVal Value As Sku)
            _sku = Value
        End Set
    End Property

    Public Property Location() As Location
        Get
            Return _location
        End Get
        Set(ByVal Value As Location)
            _location = Value
        End Set
    End Property

    Public Property RowId() As Integer
        Get
            Return _rowId
        End Get
        Set(ByVal Value As Integer)
            _rowId = Value
        End Set
    End Property
End Class
''' <summary>
''' Typed list of SkuStatus, walked in order by AssignRowIDs and the UpdateWebTables overloads.
''' </summary>
Public Class SkuStatuses
    Inherits ArrayList


    Public Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub

    Public Function Add(ByVal value As SkuStatus) As Integer
        MyBase.Add(value)
    End Function

    Default Public Property Item(ByVal index As Integer) As SkuStatus
        Get
            Return CType(MyBase.Item(index), SkuStatus)
        End Get
        Set(ByVal Value As SkuStatus)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a Skus list of the same length and order, holding the Sku of each status.
    ''' </summary>
    Public Function ToSkus() As Skus
        Dim newSkus As Skus = New Skus(Count)
        Dim skuStat As SkuStatus
        For Each skuStat In Me
            newSkus.Add(skuStat.Sku)
        Next
        Return newSkus
    End Function
End Class
Public Class Data
    ''' <summary>
    ''' One connection shared by every method in the class, built once from the ConnectionString app
    ''' setting and opened on first use by whichever method needs it.
    ''' </summary>
    Public Shared cn As New Odbc.OdbcConnection(Configuration.ConfigurationSettings.AppSettings("ConnectionString"))

    ''' <summary>
    ''' Binds a positional "?" parameter. Nothing becomes an empty string so no parameter is bound
    ''' as null. Parameters must be added in the same order as the placeholders in the SQL.
    ''' </summary>
    Private Shared Sub AddTextParameter(ByVal cmd As Odbc.OdbcCommand, ByVal value As String)
        cmd.Parameters.AddWithValue("?", If(value, String.Empty))
    End Sub

    ''' <summary>
    ''' Same as passing selling store 0, which leaves only location 0 excluded.
    ''' </summary>
    Public Shared Function LoadLocations(ByVal prods As Skus) As Locations
        Return LoadLocations(prods, 0)
    End Function
    ''' <summary>
    ''' Wraps the selling store in a one-entry exclusion list so its own stock is not offered as a
    ''' fulfillment source.
    ''' </summary>
    Public Shared Function LoadLocations(ByVal prods As Skus, ByVal sellingStore As Integer) As Locations
        Dim tmpLoc As Location = New Location
        Dim locsExclude As Locations = New Locations
        tmpLoc.ID = sellingStore
        locsExclude.Add(tmpLoc)
        Return LoadLocations(prods, locsExclude)
    End Function
    ''' <summary>
    ''' Lock object only; its Location value is never read.
    ''' </summary>
    Private Shared SyncVariable As Location = New Location
    ''' <summary>
    ''' Returns one Location per store that stocks any of the given skus and is not excluded. Each
    ''' Location holds an Inventory entry for each matching stock row, with code and on-hand
    ''' quantity.
    ''' </summary>
    Public Shared Function LoadLocations(ByVal prods As Skus, ByVal locsExclude As Locations) As Locations

        Dim cmd As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim myReader As Odbc.OdbcDataReader
        Dim bldr As Text.StringBuilder = New Text.StringBuilder
        Dim allLocs As Locations = New Locations

        ' An empty sku list returns at once, before the connection is touched and before an empty
        ' IN () list could be built.
        If prods.Count = 0 Then
            Return allLocs
        End If

        ' This lock is shared with LookupProductExistence, LoadLocation and GetGeoGraphicLocation, so
        ' they never build and run queries on the shared connection at the same time.
        SyncLock (SyncVariable)
            If Not (cn.State = ConnectionState.Open) Then
                cn.Open()
            End If
            bldr.Append(" select lm.locnum, sku, on_hand,lm.zip from weldetro_perp wp inner join loc_master lm on wp.locnum = lm.locnum ")

            bldr.Append(" where ")
            bldr.Append(" sku in (")
            Dim prd As Sku
            ' Adds one placeholder per sku and binds its code in the same order.
            For Each prd In prods
                bldr.Append("?,")
                AddTextParameter(cmd, prd.Code)
            Next
            ' Drops the trailing comma, so three skus give "?,?,?" instead of "?,?,?,".
            bldr.Remove(bldr.Length - 1, 1)
            bldr.Append(")")

            If Not (locsExclude.Count = 0) Then
                ' Excluded store numbers are written into the SQL as a literal list, not bound as
                ' parameters.
                bldr.Append(" and lm.locnum Not In( " & locsExclude.GetCommaSeparatedValues & ")")
            End If

            ' Sorting by store number is what the grouping loop below depends on: rows of one
            ' store must be adjacent.
            bldr.Append(" Order By lm.locnum")
            cmd.CommandText = bldr.ToString
            cmd.Connection = cn
            myReader = cmd.ExecuteReader
            ' A new Location starts whenever the store number differs from the previous row. For
            ' example, rows (5,A), (5,B), (7,A) give store 5 with A and B, then store 7 with A.
            Dim last_locnum As Integer = 0
            Dim loc As Location
            Do While (myReader.Read)
                If (Not last_locnum = CInt(myReader("locnum"))) Then
                    ' Capacity is the number of requested skus, the most inventory rows one store
                    ' can return here.
                    loc = New Location(prods.Count)
                    loc.ID = CInt(myReader("locnum"))
                    loc.ZipCode = CStr(myReader("zip"))
                    allLocs.Add(loc)
                End If
                Dim inv As Inventory = New Inventory
                inv.Sku.Code = CStr(myReader("sku"))
                inv.Quantity = CInt(myReader("on_hand"))
                loc.Inventorys.Add(inv)
                Debug.WriteLine("added:" + inv.Sku.Code + " loc:" + loc.ToString)
                last_locnum = CInt(myReader("locnum"))
            Loop
            myReader.Close()
        End SyncLock
        Debug.WriteLine(allLocs.Count.ToString)
        ' Frees spare capacity because the list size is final at this point.
        allLocs.TrimToSize()
        cmd.Dispose()
        Return allLocs
    End Function

    ''' <summary>
    ''' Reads the zip of one store by number. If no row matches, loc is never assigned and Nothing
    ''' is returned.
    ''' </summary>
    Public Shared Function LoadLocation(ByVal locNum As Integer) As Location
        Dim loc As Location
        Dim cmd As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim myReader As Odbc.OdbcDataReader
        Dim bldr As Text.StringBuilder = New Text.StringBuilder
        SyncLock (SyncVariable)
            If Not (cn.State = ConnectionState.Open) Then
                cn.Open()
            End If
            bldr.Append(" select lm.locnum, lm.zip from loc_master lm ")
            bldr.Append(" where ")
            ' The store number is written into the SQL text rather than bound as a parameter.
            bldr.Append(" lm.locnum = " & locNum)
            cmd.CommandText = bldr.ToString
            cmd.Connection = cn
            myReader = cmd.ExecuteReader
            ' If several rows match, each builds a new Location and the last one is returned.
            Do While (myReader.Read)
                loc = New Location(0)
                loc.ID = CInt(myReader("locnum"))
                loc.ZipCode = CStr(myReader("zip"))
            Loop
            myReader.Close()
        End SyncLock
        cmd.Dispose()
        Return loc
    End Function

    ' Retrieves when Sku productID is found in the weldetro_perp table
    ' must provide the store id used to exclude the selling store 
    ' in the where clause
    Public Shared Function LookupProductExistence(ByVal skus As Skus, ByVal sellingStore As Integer) As Skus
        ' The result holds distinct sku codes in code order, each as a new Sku that carries only
        ' its Code.
        Dim cmd As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim myReader As Odbc.OdbcDataReader
        Dim bldr As Text.StringBuilder = New Text.StringBuilder
        Dim skuResults As Skus = New Skus(skus.Count)

        SyncLock (SyncVariable)
            ' The empty check runs inside the lock; returning from within SyncLock still releases
            ' it.
            If skus.Count = 0 Then
                Return New Skus(0)
            End If
            If Not (cn.State = ConnectionState.Open) Then
                cn.Open()
            End If
            bldr.Append(" select unique sku from weldetro_perp ")
            bldr.Append(" where ")
            bldr.Append(" locnum <> " & sellingStore)
            ' Only stock with a positive on-hand count counts as existing.
            bldr.Append(" and on_hand > 0")
            bldr.Append(" and sku in (")
            Dim sku1 As Sku
            For Each sku1 In skus
                bldr.Append("?,")
                AddTextParameter(cmd, sku1.Code)
            Next
            bldr.Remove(bldr.Length - 1, 1)
            bldr.Append(")")
            bldr.Append(" Order By sku")
            cmd.CommandText = bldr.ToString
            Debug.Write(bldr.ToString)
            cmd.Connection = cn
            myReader = cmd.ExecuteReader
            Do While (myReader.Read)
                Dim tmpSku As Sku = New Sku
                tmpSku.Code = CStr(myReader("sku"))
                skuResults.Add(tmpSku)
            Loop
            myReader.Close()
        End SyncLock
        cmd.Dispose()
        Return skuResults
    End Function

    ''' <summary>
    ''' Gives each SkuStatus the lowest open row_id for its order, group and sku, skipping rows
    ''' already given to earlier entries. For example, two statuses for sku X with open rows 10 and
    ''' 12 get 10, then 12. Returns False at the first sku with no free row; rowids already set stay
    ''' set.
    ''' </summary>
    Public Shared Function AssignRowIDs(ByVal statUpdate As StatusUpdate) As Boolean
        Dim cmd As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim myReader As Odbc.OdbcDataReader
        Dim strSQL As String
        Dim bldr As Text.StringBuilder = New Text.StringBuilder

        If Not (cn.State = ConnectionState.Open) Then
            cn.Open()
        End If
        cmd.Connection = cn

        For Each ski As SkuStatus In statUpdate.SkusUpdated
            ' nvl turns "no matching row" into -1, which the loop below treats as failure.
            strSQL = "select nvl(min(row_id),-1) from web_order_detail2 where order_num = ? and order_group = ? and sku = ? and item_status not in ('cancelled','shipped','complete') "
            ' The command is reused across skus, so the previous sku's parameters are cleared
            ' before rebinding.
            cmd.Parameters.Clear()
            AddTextParameter(cmd, Trim(statUpdate.OrderNumber))
            AddTextParameter(cmd, Trim(statUpdate.OrderGroup))
            AddTextParameter(cmd, ski.Sku.Code)
            ' bldr holds the ids already chosen, such as "10,12", so a repeated sku does not claim
            ' the same row twice.
            If (bldr.Length > 0) Then
                strSQL = Trim(strSQL) & " and row_id not in (" & bldr.ToString & ")"
            End If
            cmd.CommandText = strSQL
            cmd.CommandType = CommandType.Text
            ski.rowid = CInt(cmd.ExecuteScalar)
            If (ski.rowid = -1) Then
                cmd.Dispose()
                Return False
            End If
            If (bldr.Length > 0) Then
                bldr.Append(",")
            End If
            bldr.Append(ski.rowid)
        Next
        cmd.Dispose()
        Return True
    End Function


    ''' <summary>
    ''' Applies each status to its own row in list order and stops at the first failure; rows
    ''' updated before it stay updated.
    ''' </summary>
    Public Shared Function UpdateWebTables(ByVal statUpdate As StatusUpdate) As Boolean
        For Each ski As SkuStatus In statUpdate.SkusUpdated
            If Not (UpdateWebTables(ski.Stat, ski.Sku, ski.rowid, statUpdate.OrderGroup, statUpdate.OrderNumber, statUpdate.Locnum)) Then
                Return False
            End If
        Next
        Return True
    End Function


    ''' <summary>
    ''' Sets status, order group and fulfilling store on one web_order_detail2 row, matched by order
    ''' number, sku and row id, then records the change in web_audit2 under the action name
    ''' "process_hist".
    ''' </summary>
    Public Shared Function UpdateWebTables(ByVal orderStat As WELDETROGlobals.OrderStatus, ByVal sku As Sku, ByVal rowId As Integer, ByVal newOrderGroup As Integer, ByVal orderNumber As String, ByVal newLocnum As Integer) As Boolean
        Dim cmd As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim strSQL As String
        If Not (cn.State = ConnectionState.Open) Then
            cn.Open()
        End If
        cmd.Connection = cn
        Dim stat As WELDETROGlobals.OrderStatus
        ' NotSent is stored as Processing in both the detail row and the audit row; any other
        ' status is stored as given.
        If orderStat = WELDETROGlobals.OrderStatus.NotSent Then
            stat = WELDETROGlobals.OrderStatus.Processing
        Else
            stat = orderStat
        End If
        ' Status, group, store and row id are written into the SQL text; only order number and sku
        ' are bound, in that order.
        strSQL = "Update web_order_detail2 set item_status = '" & WELDETROGlobals.GetOrderStatusString(stat) & "',order_group = '" & newOrderGroup & "',order_fulfill = " & newLocnum & " where order_num = ? and sku = ? and row_id = " & rowId
        AddTextParameter(cmd, orderNumber)
        AddTextParameter(cmd, sku.Code)
        cmd.CommandText = strSQL
        cmd.CommandType = CommandType.Text
        Try
            cmd.ExecuteNonQuery()
        Catch Ex As Exception
            cmd.Dispose()
            Return False
        End Try
        ' The audit row is written only when the update did not throw, and a failed audit row fails the update.
        If Not WebAuditInsert(orderNumber, rowId, sku, newLocnum, stat, "process_hist") Then
            cmd.Dispose()
            Return False
        End If
        cmd.Dispose()
        Return True
    End Function
    Public Shared Function UpdateWebTables(ByVal skuFulFill As SkuFulfill, ByVal orderStat As WELDETROGlobals.OrderStatus, ByVal newOrderGroup As Integer, ByVal orderNumber As String, ByVal newLocnum As Integer) As Boolean
        ' The store written is the fulfillment's own Location.ID, and the row is the fulfillment's
        ' RowId.
        Return UpdateWebTables(orderStat, skuFulFill.Sku, skuFulFill.RowId, newOrderGroup, orderNumber, skuFulFill.Location.ID)
    End Function
    ''' <summary>
    ''' Writes every status in the list with the same group, order number and store, stopping at the
    ''' first failure.
    ''' </summary>
    Public Shared Function UpdateWebTables(ByVal skuStatuses As SkuStatuses, ByVal orderGroup As Integer, ByVal orderNumber As String, ByVal locnum As Integer) As Boolean
        For Each ski As SkuStatus In skuStatuses
            If Not (UpdateWebTables(ski.Stat, ski.Sku, ski.rowid, orderGroup, orderNumber, locnum)) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Gives every fulfillment the same status and group, stopping at the first failure.
    ''' </summary>
    Public Shared Function UpdateWebTables(ByVal skuFulFills As SkuFulfills, ByVal orderStat As WELDETROGlobals.OrderStatus, ByVal newOrderGroup As Integer, ByVal orderNumber As String, ByVal newLocnum As Integer) As Boolean
        For Each sfill As SkuFulfill In skuFulFills
            If Not (UpdateWebTables(sfill, orderStat, newOrderGroup, orderNumber, newLocnum)) Then
                Return False
            End If
        Next
        Return True
    End Function


    ''' <summary>
    ''' Writes the group-level status of a StatusUpdate for its order, group and store.
    ''' </summary>
    Public Shared Function UpdateStatusTable(ByVal statUpdate As StatusUpdate) As Boolean
        Return UpdateStatusTable(statUpdate.GroupStatus, statUpdate.OrderGroup, statUpdate.OrderNumber, statUpdate.Locnum)
    End Function

    ''' <summary>
    ''' Updates or inserts the status row for an order group. The update runs first; if it changes
    ''' no rows, a new row is inserted. Either statement throwing gives False.
    ''' </summary>
    Public Shared Function UpdateStatusTable(ByVal stat As WELDETROGlobals.OrderStatus, ByVal newOrderGroup As Integer, ByVal orderNumber As String, ByVal newLocnum As Integer) As Boolean
        Dim cmd As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim strSQL As String
        If Not (cn.State = ConnectionState.Open) Then
            cn.Open()
        End If
        cmd.Connection = cn
        strSQL = "Update weldetro_status_info set stat = '" & WELDETROGlobals.GetOrderStatusString(stat) & "', locnum = " & newLocnum & ", change_dtim = current where order_num = ? and order_group = '" & newOrderGroup & "'"
        AddTextParameter(cmd, orderNumber)
        cmd.CommandText = strSQL
        cmd.CommandType = CommandType.Text
        Try
            ' Zero affected rows means the order group has no status row yet, so one is inserted
            ' instead.
            If cmd.ExecuteNonQuery = 0 Then
                strSQL = "insert into weldetro_status_info values (?," & newOrderGroup & "," & newLocnum & ",'" & WELDETROGlobals.GetOrderStatusString(stat) & "',current,0)"
                ' The same command is reused for the insert, so the update's parameter is cleared
                ' first.
                cmd.Parameters.Clear()
                AddTextParameter(cmd, orderNumber)
                cmd.CommandText = strSQL
                cmd.CommandType = CommandType.Text
                Try
                    cmd.ExecuteNonQuery()
                Catch Ex As Exception
                    cmd.Dispose()
                    Return False
                End Try
            End If
        Catch Ex As Exception
            cmd.Dispose()
            Return False
        End Try
        cmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Adds one audit row with values in table column order: order number, row id, sku, store,
    ''' action name, status text, current time and 0. Three parameters are bound in that order.
    ''' Returns False if the insert throws.
    ''' </summary>
    Public Shared Function WebAuditInsert(ByVal orderNumber As String, ByVal rowid As Integer, ByVal sku As Sku, ByVal locnum As Integer, ByVal stat As WELDETROGlobals.OrderStatus, ByVal actionApp As String) As Boolean
        Dim cmd As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim strSQL As String
        If Not (cn.State = ConnectionState.Open) Then
            cn.Open()
        End If
        cmd.Connection = cn
        strSQL = "insert into web_audit2 values (?," & rowid & ",?," & locnum & ",?,'" & WELDETROGlobals.GetOrderStatusString(stat) & "',current,0)"
        AddTextParameter(cmd, orderNumber)
        AddTextParameter(cmd, sku.Code)
        AddTextParameter(cmd, actionApp)
        cmd.CommandText = strSQL
        cmd.CommandType = CommandType.Text
        Try
            cmd.ExecuteNonQuery()
        Catch Ex As Exception
            cmd.Dispose()
            Return False
        End Try
        cmd.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Collects the distinct stores already named in web_audit2 for any sku of the given order
    ''' group, as Location objects holding only an ID. If the query throws, the stores read so far
    ''' are returned, which may be none.
    ''' </summary>
    Public Shared Function GetExcludeLocs(ByVal orderNumber, ByVal orderGroup) As Locations
        Dim cmd As New Odbc.OdbcCommand
        If Not (cn.State = ConnectionState.Open) Then
            cn.Open()
        End If
        cmd.Connection = cn
        Dim strSQL As String = "select unique locnum from web_audit2 " & _
        "where order_num = ? " & _
        "and sku in (select sku from web_order_detail2 where order_num = ? " & _
        "and order_group = ?)"
        ' The order number is bound twice because it appears in both the outer query and the
        ' subquery.
        AddTextParameter(cmd, Convert.ToString(orderNumber))
        AddTextParameter(cmd, Convert.ToString(orderNumber))
        ' The group is bound with its own runtime type rather than as text.
        cmd.Parameters.AddWithValue("?", orderGroup)
        Dim excludeLocs As Locations = New Locations

        cmd.CommandText = strSQL
        cmd.CommandType = CommandType.Text
        Try
            Dim myReader As Odbc.OdbcDataReader = cmd.ExecuteReader
            While (myReader.Read)
                Dim nextLoc As New Location(1)
                nextLoc.ID = myReader.Item("locnum")
                excludeLocs.Add(nextLoc)
            End While
            myReader.Close()
        Catch Ex As Exception
            cmd.Dispose()
            Return excludeLocs
        End Try
        cmd.Dispose()
        Return excludeLocs
    End Function

    Public Shared Function GetNextOrderGroup(ByVal orderNumber) As Integer
        Dim cmd As Odbc.OdbcCommand
        cmd = New Odbc.OdbcCommand
        If Not (cn.State = ConnectionState.Open) Then
            cn.Open()
        End If
        cmd.Connection = cn
        ' The next group is the highest existing group plus one. For example, groups 1 and 2 give
        ' 3, and an order with no rows gives 1. A query failure gives -1.
        Dim strSQL As String = "select nvl(max(order_group),0) + 1 from web_order_detail2 where order_num = ? "
        ' The order number is trimmed before binding, as in AssignRowIDs.
        AddTextParameter(cmd, Trim(orderNumber))

        cmd.CommandText = strSQL
        cmd.CommandType = CommandType.Text
        Try
            ' Assigning the function name sets the return value; the catch below replaces it with
            ' -1.
            GetNextOrderGroup = CInt(cmd.ExecuteScalar())
        Catch Ex As Exception
            cmd.Dispose()
            GetNextOrderGroup = -1
        End Try
        cmd.Dispose()

    End Function
    ''' <summary>
    ''' A zip that is not in zip_code gives latitude 0 and longitude 0.
    ''' </summary>
    Public Shared Function GetGeoGraphicLocation(ByVal zipCode As String) As GeoGraphicLocation
        Dim cmd As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim myReader As Odbc.OdbcDataReader
        Dim geo As GeoGraphicLocation
        cmd.CommandText = "select latitude, longitude from zip_code where zip = ?"
        AddTextParameter(cmd, zipCode)
        ' The command is prepared outside the lock; only the open, execute and read steps share
        ' the lock with the other lookups.
        SyncLock (SyncVariable)
            If Not (cn.State = ConnectionState.Open) Then
                cn.Open()
            End If
            cmd.Connection = cn
            myReader = cmd.ExecuteReader
            ' Only the first matching row is read; with none, geo keeps its default values.
            If myReader.Read Then
                geo.Latitude = CDbl(myReader("latitude"))
                geo.Longitude = CDbl(myReader("longitude"))
            End If
            myReader.Close()
        End SyncLock
        cmd.Dispose()
        Return geo
    End Function
    ''' <summary>
    ''' Looks up coordinates by the location's zip code.
    ''' </summary>
    Public Shared Function GetGeoGraphicLocation(ByVal loc As Location) As GeoGraphicLocation
        Return GetGeoGraphicLocation(loc.ZipCode)
    End Function

    ''' <summary>
    ''' True only when the stored store number of the order group equals statUpdate.Locnum. A query
    ''' failure gives False. With no status row the scalar is Nothing, which CInt turns into 0, so
    ''' the result then depends on whether Locnum is 0.
    ''' </summary>
    Public Shared Function VerifyCurrentLoc(ByVal statUpdate As StatusUpdate) As Boolean
        Dim cmd As Odbc.OdbcCommand = New Odbc.OdbcCommand
        If Not (cn.State = ConnectionState.Open) Then
            cn.Open()
        End If
        cmd.Connection = cn

        Dim strSQL As String = "select locnum from weldetro_status_info where order_num = ? and order_group = ?"
        AddTextParameter(cmd, statUpdate.OrderNumber)
        ' Order number and group are bound in the order of the two placeholders.
        AddTextParameter(cmd, statUpdate.OrderGroup)
        cmd.CommandText = strSQL
        Dim findLocnum As Integer
        Try
            findLocnum = CInt(cmd.ExecuteScalar)
        Catch Ex As Exception
            cmd.Dispose()
            Return False
        End Try
        cmd.Dispose()
        If findLocnum = statUpdate.Locnum Then
            Return True
        End If
        Return False
    End Function

End Class
