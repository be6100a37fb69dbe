<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Rows for the stand-in database, written through the program's own connection. Each test class
''' inherits it, so every test starts from empty tables.
''' </summary>
Public Class TestDb
    ''' <summary>
    ''' xUnit builds a new instance for each test, so these deletes run before every test. The
    ''' shared tables and connection are why parallel runs are turned off.
    ''' </summary>
    Public Sub New()
        For Each table As String In New String() {"weldetro_perp", "loc_master", "web_order_detail2", "weldetro_status_info", "web_audit2", "zip_code"}
            Exec("delete from " & table)
        Next
    End Sub

    Public Shared Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        NewCommand(sql, values).ExecuteNonQuery()
    End Sub

    Public Shared Function Rows(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Dim table As New DataTable
        table.Load(NewCommand(sql, values).ExecuteReader())
        Return table
    End Function

    Private Shared Function NewCommand(ByVal sql As String, ByVal values() As Object) As Odbc.OdbcCommand
        ' Data.cn is opened only when it is not already open, and it is left open for later calls.
        If Not (Data.cn.State = ConnectionState.Open) Then
            Data.cn.Open()
        End If
        Dim cmd As New Odbc.OdbcCommand(sql, Data.cn)
        For Each value As Object In values
            ' ODBC binds "?" markers by position, so values must be given in the order of the
            ' markers in the SQL.
            cmd.Parameters.AddWithValue("?", value)
        Next
        Return cmd
    End Function

    Public Shared Sub AddStock(ByVal locnum As Integer, ByVal zip As String, ByVal ParamArray skuAndOnHand() As Object)
        ' Records the store's zip, then reads the rest of the arguments as sku and on-hand pairs.
        Exec("insert into loc_master values (?, ?)", locnum, zip)
        For i As Integer = 0 To skuAndOnHand.Length - 1 Step 2
            Exec("insert into weldetro_perp values (?, ?, ?)", locnum, skuAndOnHand(i), skuAndOnHand(i + 1))
        Next
    End Sub
End Class
