''' <summary>
''' Defines the order statuses and converts them to and from text. GetOrderStatus upper-cases its
''' input, so "Picked" and "picked" both yield Picked. Text that matches no case leaves the function
''' without a return and yields the enum's default, its first member OutOfStock. The two mappings
''' differ for OutOfStock: it is written as "out of stk" but parsed only from "out of stock", so
''' "out of stk" reaches OutOfStock only through that default. GetOrderStatusString covers all ten
''' members; a value outside them returns Nothing.
''' </summary>
Public Module WELDETROGlobals

    Public Enum OrderStatus

        OutOfStock
        Shipped
        Processing
        Acknowledged
        Cancelled
        Complete
        Hold
        NotSent
        Picked
        Reserved
    End Enum

    Public Function GetOrderStatusString(ByVal orderStat As OrderStatus) As String
        Select Case orderStat
            Case OrderStatus.OutOfStock
                Return ("out of stk")
            Case OrderStatus.Picked
                Return ("picked")
            Case OrderStatus.Processing
                Return ("processing")
            Case OrderStatus.Shipped
                Return ("shipped")
            Case OrderStatus.Acknowledged
                Return ("acknowledged")
            Case OrderStatus.Cancelled
                Return ("cancelled")
            Case OrderStatus.Complete
                Return ("complete")
            Case OrderStatus.Hold
                Return ("hold")
            Case OrderStatus.NotSent
                Return ("notsent")
            Case OrderStatus.Reserved
                Return ("reserved")
        End Select
    End Function

    Public Function GetOrderStatus(ByVal orderString As String) As OrderStatus
        Select Case UCase(orderString)
            Case "ACKNOWLEDGED"
                Return (OrderStatus.Acknowledged)
            Case "CANCELLED"
                Return (OrderStatus.Cancelled)
            Case "COMPLETE"
                Return (OrderStatus.Complete)
            Case "HOLD"
                Return (OrderStatus.Hold)
            Case "NOTSENT"
                Return (OrderStatus.NotSent)
            Case "OUT OF STOCK"
                Return (OrderStatus.OutOfStock)
            Case "PICKED"
                Return (OrderStatus.Picked)
            Case "PROCESSING"
                Return (OrderStatus.Processing)
            Case "RESERVED"
                Return (OrderStatus.Reserved)
            Case "SHIPPED"
                Return (OrderStatus.Shipped)
        End Select
    End Function


End Module
