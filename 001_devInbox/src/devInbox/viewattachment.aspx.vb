Imports devBiz.Net.Mail

Namespace devInbox
Public Class viewattachment
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Its Text goes into the page as markup, so each branch below sanitizes or HTML-encodes what
    ''' it puts there.
    ''' </summary>
    Protected WithEvents lblBody As System.Web.UI.WebControls.Label



    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The aid and type come from the query string, and the bytes come from the session under
        ' "devInboxAtt-" plus the aid. A type that starts with neither "text" nor "message" writes
        ' nothing to the label.
        Dim id As String = Request("aid")
        Dim type As String = Request("type")
        Dim data() As Byte = Session("devInboxAtt-" & id)
        If type.StartsWith("text") Then
            If type = "text/html" Then
                lblBody.Text = New Ganss.Xss.HtmlSanitizer().Sanitize(System.Text.Encoding.Default.GetString(data))
            Else
                lblBody.Text = "<pre>" & Server.HtmlEncode(System.Text.Encoding.Default.GetString(data)) & "</pre>"
            End If
        ElseIf type.StartsWith("message") Then
            Dim tmpMessage As New devBiz.Net.Mail.MailMessage
            Dim stream As New System.IO.MemoryStream
            stream.Write(data, 0, data.Length)
            ' Write leaves the position at the end, so the stream is rewound before the message is
            ' parsed from it.
            stream.Seek(0, IO.SeekOrigin.Begin)
            tmpMessage.LoadMessageFromStream(stream)
            lblBody.Text &= New MessageViewer(tmpMessage, True).ToString
        End If
    End Sub

End Class
End Namespace
