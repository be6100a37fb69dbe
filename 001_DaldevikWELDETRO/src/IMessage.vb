''' <summary>
''' Implementers build a reply with CreateResponse and then expose the resulting XML as text through
''' XMLResponse.
''' </summary>
Public Interface IMessage
    Sub CreateResponse()
    ReadOnly Property XMLResponse() As String
End Interface
