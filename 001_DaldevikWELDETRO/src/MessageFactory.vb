Public Class MessageFactory
    ''' <summary>
    ''' Throws if the string is not well-formed XML or lacks the description type and format
    ''' elements.
    ''' </summary>
    Public Shared Function GetMessage(ByVal xmlString As String) As IMessage
        Dim msg As IMessage

         Dim xmlDoc As New System.Xml.XmlDocument()
         xmlDoc.LoadXml(xmlString)
        Dim type As String = xmlDoc.SelectSingleNode("//message/description/type").InnerXml
        Dim format As String = xmlDoc.SelectSingleNode("//message/description/format").InnerXml
        ' Only format picks the class; an unknown format returns Nothing.
        Select Case format
            Case "shipping-availability-request"
                Dim shipMsg As New SendSaleShippingAvailability(xmlDoc)
                msg = shipMsg
            Case "order-creation"
                Dim orderMsg As New SendSaleShippingLocator(xmlDoc)
                msg = orderMsg
            Case "order-status-change"
                Dim statMsg As New StatusUpdate(xmlDoc)
                msg = statMsg
            Case Else

        End Select

        Return msg
    End Function


End Class
