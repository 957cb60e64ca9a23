Namespace devInbox
    Public Class getattachment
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
        ''' One POP3 connection per request: CheckLogin connects it and the Finally in Page_Load
        ''' disconnects it.
        ''' </summary>
        Dim Inbox As New devBiz.Net.Mail.POP3
        Dim msg As devBiz.Net.Mail.MailMessage
        Dim sServer, sUserName, sPassword As String
        Dim iMsgID As Long

        ''' <summary>
        ''' Streams a single attachment as a download. msgid and aid arrive 1-based and are turned
        ''' into the 0-based indexes used for lookup, e.g. msgid=3&amp;aid=1 reads
        ''' Inbox(2).Attachments(0). The Finally disconnects even when a lookup throws.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            'Put user code to initialize the page here

            CheckLogin()

            Try
                iMsgID = Request("msgid")

                Dim a As devBiz.Net.Mail.Attachment
                Dim aID As Integer
                aID = Request("aid")

                msg = Inbox(iMsgID - 1)
                a = msg.Attachments(aID - 1)

                ' An attachment with no content type is sent as generic binary.
                If a.ContentType = "" Then
                    Response.ContentType = "application/octet-stream"
                Else
                    Response.ContentType = a.ContentType
                End If

                ' "attachment" in Content-Disposition makes the browser save the data under the
                ' proposed filename rather than display it.
                Response.AddHeader("Content-Disposition", "attachment; filename=""" & a.ProposedFilename & """")
                Response.BinaryWrite(a.GetBinaryData)
            Finally
                Inbox.Disconnect()
            End Try

        End Sub

        ''' <summary>
        ''' Reads the login from session, sends the user to login when no user name is stored, and
        ''' otherwise connects; a failed connect goes to login with the server's last error in the
        ''' query string.
        ''' </summary>
        Public Sub CheckLogin()
            sServer = Session("devInboxServer")
            sUserName = Session("devInboxUserName")
            sPassword = Session("devInboxPassword")

            If sUserName = "" Then
                Response.Redirect("login.aspx")
            End If

            Inbox.Host = sServer
            Inbox.Username = sUserName
            Inbox.Password = sPassword

            If Inbox.Connect <> True Then
                Inbox.Disconnect()
                Response.Redirect("login.aspx?msg=" & Inbox.LastError)
            End If
        End Sub


    End Class
End Namespace
