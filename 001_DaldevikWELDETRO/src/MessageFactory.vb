''' <summary>
''' Parses the XML once and picks the message class from the text of the description's format
''' element, passing the parsed document to that class's constructor. Both the type and format
''' elements must be present under message/description.
''' </summary>
Public Class MessageFactory
    Public Shared Function GetMessage(ByVal xmlString As String) As IMessage
        Dim msg As IMessage

         Dim xmlDoc As New System.Xml.XmlDocument()
         xmlDoc.LoadXml(xmlString)
        Dim type As String = xmlDoc.SelectSingleNode("//message/description/type").InnerXml
        Dim format As String = xmlDoc.SelectSingleNode("//message/description/format").InnerXml
        Select Case format
            Case "shipping-availability-request"
                msg = New SendSaleShippingAvailability(xmlDoc)
            Case "order-creation"
                msg = New SendSaleShippingLocator(xmlDoc)
            Case "order-status-change"
                msg = New StatusUpdate(xmlDoc)
            Case Else

        End Select

        Return msg
    End Function


End Class
