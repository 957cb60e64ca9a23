Namespace devInbox
    Public Class compose
        Inherits System.Web.UI.Page
        Protected WithEvents lblMsg As System.Web.UI.WebControls.Label
        Protected WithEvents txtTo As System.Web.UI.WebControls.TextBox
        Protected WithEvents txtFromName As System.Web.UI.WebControls.TextBox
        Protected WithEvents txtSubject As System.Web.UI.WebControls.TextBox
        Protected WithEvents cmdSend1 As System.Web.UI.HtmlControls.HtmlInputButton
        Protected WithEvents lblAttachments As System.Web.UI.WebControls.Label
        Protected WithEvents txtFromEmail As System.Web.UI.WebControls.TextBox
        Protected WithEvents Content As System.Web.UI.HtmlControls.HtmlTextArea
        Protected WithEvents cmdAttachments As System.Web.UI.HtmlControls.HtmlInputButton
        Protected WithEvents cmdSend As System.Web.UI.HtmlControls.HtmlInputButton


        ''' <summary>
        ''' The draft being edited. Page_Load reads it from Session("devInboxMessage") on every
        ''' request, and SaveMessage and SendTheMessage write it back, so the session copy is what
        ''' carries the draft from one request to the next.
        ''' </summary>
        Dim msg As devBiz.Net.Mail.MailMessage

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
        ''' Load runs before the button handlers, so on a postback the typed fields are already
        ''' copied into the draft when SendTheMessage or cmdAttachments_ServerClick runs.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            'Put user code to initialize the page here
            Dim sUserName As String
            sUserName = Session("devInboxUserName")

            ' VB treats a missing session value (Nothing) as equal to "", so an expired session
            ' also goes to login; Response.Redirect ends the request, so the lines below don't
            ' run.
            If sUserName = "" Then
                Response.Redirect("login.aspx")
            End If

            ' The draft from the session is reused; only a first request with a non-empty "new"
            ' parameter replaces it below.
            msg = Session("devInboxMessage")

            If IsPostBack Then
                SaveSender()
                SaveMessage()
            Else
                If Request("new") <> "" Then
                    msg = New devBiz.Net.Mail.MailMessage
                    If Request("mailto") <> "" Then
                        msg.To.Add(Request("mailto"))
                    End If
                    Session("devInboxMessage") = msg
                End If
            End If

            ' Runs on every request, after any postback save, so the form is always refilled from
            ' the draft.
            DisplayMessage()
            DisplayAttachments()
        End Sub

        ''' <summary>
        ''' Sender details are kept under their own session keys rather than in the draft, so
        ''' DisplayMessage refills them even on a brand-new draft.
        ''' </summary>
        Public Sub SaveSender()
            Session("SenderName") = txtFromName.Text
            Session("SenderEmail") = txtFromEmail.Text
        End Sub

        Public Sub DisplayMessage()
            ' Only the first recipient is shown, and SaveMessage clears To and adds the single
            ' text box value, so after a postback the draft holds exactly one address.
            If msg.To.Count > 0 Then
                txtTo.Text = msg.To(0).EMail
            End If

            txtSubject.Text = msg.Subject

            txtFromName.Text = Session("SenderName")
            txtFromEmail.Text = Session("SenderEmail")

            ' After a postback the text area already holds the posted text, so the body is loaded
            ' from the draft only when the area is empty; this keeps edits from being overwritten.
            If Content.InnerHtml = "" Then
                Content.InnerHtml = msg.AsHTML
            End If
        End Sub

        Public Sub DisplayAttachments()
            lblAttachments.Text = ""
            Dim a As devBiz.Net.Mail.Attachment
            ' Builds one "name (size)<br>" line per attachment, using the same size formatting as
            ' the inbox list.
            For Each a In msg.Attachments
                lblAttachments.Text = lblAttachments.Text & a.FileName & " (" & utils.GetSizeText(a.FileSize) & ")<br>"
            Next
            If lblAttachments.Text = "" Then
                lblAttachments.Text = "(none)<br>"
            End If
        End Sub

        Sub SaveMessage()
            msg.To.Clear()
            msg.To.Add(txtTo.Text)
            msg.From.Name = txtFromName.Text
            msg.From.EMail = txtFromEmail.Text
            msg.Subject = txtSubject.Text

            ' The same posted text is stored as both the HTML and the plain body.
            msg.HTMLMessage.Body = Content.InnerText
            msg.PlainMessage.Body = Content.InnerText

            Session("devInboxMessage") = msg
        End Sub

        ''' <summary>
        ''' Saving first keeps the typed text in the session draft even when the empty-recipient
        ''' check stops the send. The SMTP host and credentials reuse the session keys from the POP3
        ''' login. On failure the draft is kept and the server's last error is shown. On success a
        ''' new empty draft is stored, but this response's fields were already filled in Page_Load.
        ''' </summary>
        Sub SendTheMessage()
            SaveMessage()
            If txtTo.Text = "" Then
                lblMsg.Text = "Please specify an email address to send your message to."
                Exit Sub
            End If
            Dim sServer, sUserName, sPassword As String
            sServer = Session("devInboxServer")
            sUserName = Session("devInboxUserName")
            sPassword = Session("devInboxPassword")

            msg.SMTPServer.Host = sServer
            msg.SMTPServer.Username = sUserName
            msg.SMTPServer.Password = sPassword

            If Not msg.Send() Then
                lblMsg.Text = "Your email couldn't be sent.<br>devMail.Net returns an error:<br><br><i>" & msg.SMTPServer.LastError & "</i>"
            Else
                lblMsg.Text = "Your email has been sent."
                msg = New devBiz.Net.Mail.MailMessage
                Session("devInboxMessage") = msg
            End If
        End Sub

        ''' <summary>
        ''' Both send buttons run the same routine.
        ''' </summary>
        Private Sub cmdSend_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.ServerClick
            SendTheMessage()
        End Sub

        ''' <summary>
        ''' Saves before leaving so the session draft holds what was typed when the attachments page
        ''' is opened.
        ''' </summary>
        Private Sub cmdAttachments_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAttachments.ServerClick
            SaveMessage()
            Response.Redirect("attachments.aspx?reply=true")
        End Sub

        Private Sub cmdSend1_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend1.ServerClick
            SendTheMessage()
        End Sub

        ''' <summary>
        ''' Returns to the inbox page last listed, using the number DisplayMessages stored in
        ''' Session("devInboxPage").
        ''' </summary>
        Public Sub GoToInbox()
            Response.Redirect("inbox.aspx?page=" & Session("devInboxPage"))
        End Sub

    End Class
End Namespace
