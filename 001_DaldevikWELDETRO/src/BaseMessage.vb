''' <summary>
''' Wraps a parsed XML message together with a Description built from it. The document and string
''' constructors both load the XML first and then call SetDescriptionProperties, so Description
''' reflects the document only when one of those is used. The parameterless constructor leaves an
''' empty document and a fresh Description. Derived messages use the protected helpers to add a
''' responses element to the root.
''' </summary>
Public Class BaseMessage
    Private _description As New Description
    Private _XMLDoc As System.Xml.XmlDocument
  
    Public Property Description() As Description
        Get
            Return _description

        End Get
        Set(ByVal Value As Description)
            _description = Value
        End Set
    End Property
    Public Property XMLDoc() As System.Xml.XmlDocument
        Get
            Return _XMLDoc

        End Get
        Set(ByVal Value As System.Xml.XmlDocument)
            _XMLDoc = Value
        End Set
    End Property
    Public Sub New()
        XMLDoc = New System.Xml.XmlDocument

    End Sub
    Public Sub New(ByVal xmlDoc As System.Xml.XmlDocument)
        Me.XMLDoc = xmlDoc
        Me.Description.SetDescriptionProperties(Me.XMLDoc)
    End Sub
    Public Sub New(ByVal xmlString As String)
        Dim doc As New System.Xml.XmlDocument()
        doc.LoadXml(xmlString)
        XMLDoc = doc
        Me.Description.SetDescriptionProperties(Me.XMLDoc)
    End Sub
    Protected Function ResponsesElementExists() As Boolean
        Dim messageNode As System.Xml.XmlNode

        ' Finds the first message element anywhere in the document, and the check then looks only
        ' at its direct children.
        messageNode = Me.XMLDoc.SelectSingleNode("//message")
        If messageNode.Item("responses") Is Nothing Then
            Return False
        End If
        Return True
    End Function
    Protected Sub CreateResponsesElement()
        ' Checking for an existing element first keeps repeated calls from appending a second
        ' responses element.
        If Not ResponsesElementExists() Then
            Dim element As System.Xml.XmlElement = Me.XMLDoc.CreateElement("responses")
            Me.XMLDoc.DocumentElement.AppendChild(element)
        End If
    End Sub

End Class
