''' <summary>
''' Windows form that turns the text in TextBox1 into a message object on a button click and shows
''' that message's XML response in TextBox2.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim msg As IMessage = MessageFactory.GetMessage(TextBox1.Text)
        ' CreateResponse is called before XMLResponse is read on the next line.
        msg.CreateResponse()
        TextBox2.Text = msg.XMLResponse

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
