Imports devBiz.Net.Mail
Imports System.IO
Namespace devInbox
''' <summary>
''' Shows one message from the POP3 mailbox, chosen by the 1-based "msgid" query value, and connects
''' and disconnects again on every request.
''' </summary>
Public Class read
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

    Protected WithEvents cmdDelete As System.Web.UI.WebControls.Button
    Protected WithEvents cmdNext As System.Web.UI.WebControls.Button
    Protected WithEvents cmdPrev As System.Web.UI.WebControls.Button
    Protected WithEvents cmdForward As System.Web.UI.WebControls.Button
    Protected WithEvents cmdReply As System.Web.UI.WebControls.Button
    Protected WithEvents lblDate As System.Web.UI.WebControls.Label
    Protected WithEvents cmdInbox As System.Web.UI.WebControls.Button
    Protected WithEvents lblSubject As System.Web.UI.WebControls.Label
    Protected WithEvents lblBody As System.Web.UI.WebControls.Label
    Protected WithEvents lblSender As System.Web.UI.WebControls.Label
    Protected WithEvents lblAttachments As System.Web.UI.WebControls.Label
    Protected WithEvents lblSenderEmail As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' A new POP3 object per request; msg is filled by DisplayMessage during Page_Load, which runs
    ''' before any button handler in the same request.
    ''' </summary>
    Dim Inbox As New POP3
    Dim msg As MailMessage
    Dim sServer, sUserName, sPassword As String
    Dim iMsgID As Long

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not Request("msgid") = "" Then
            ' CLng throws on a non-numeric value; a missing value redirects to login, and Redirect
            ' without a second argument ends the response.
            iMsgID = CLng(Request("msgid"))
        Else
            Response.Redirect("login.aspx")
        End If

        CheckLogin()

        ' Example: with 5 messages, msgid 1 disables Prev and msgid 5 disables Next.
        If iMsgID <= 1 Then cmdPrev.Enabled = False
        If iMsgID >= Inbox.NumberOfMessages Then cmdNext.Enabled = False
        DisplayMessage()
    End Sub

    ''' <summary>
    ''' Loads the credentials the login page put in session and must run before any Inbox call. With
    ''' no user name, or when Connect fails, it sends the user back to login, passing the error
    ''' text.
    ''' </summary>
    Sub CheckLogin()
        sServer = Session("devInboxServer")
        sUserName = Session("devInboxUserName")
        sPassword = Session("devInboxPassword")

        If sUserName = "" Then
            Response.Redirect("login.aspx")
        End If
        Inbox.Host = sServer
        Inbox.Username = sUserName
        Inbox.Password = sPassword
        If Not Inbox.Connect Then
            Inbox.Disconnect()
            Response.Redirect("login.aspx?msg=" & Inbox.LastError)
        End If
    End Sub

    Sub DisplayMessage()
        Dim iCount As Integer = 0
        Dim sIcon, sContentType, sAttachmentName As String
        Dim attachment As Attachment
        Dim appPath As String = Path.GetFullPath(System.AppDomain.CurrentDomain.BaseDirectory)

        Try
            ' The indexer is zero-based, so msgid 3 reads index 2; if the fetch fails, the user
            ' returns to the inbox.
            msg = Inbox(iMsgID - 1)
        Catch
            Inbox.Disconnect()
            GoToInbox()
            Exit Sub
        End Try
        Dim sFrom, sPriorityIcon As String

        If msg.From.Name = "" Then
            ' The address is URL-encoded for the query string, then HTML-encoded for the
            ' attribute; the link text is the sender name, or the address when there is no name.
            sFrom = "<a href=""compose.aspx?new=true&mailto=" & Server.HtmlEncode(Server.UrlEncode("" & msg.From.EMail)) & """>" & Server.HtmlEncode("" & msg.From.EMail) & "</a>"
        Else
            sFrom = "<a href=""compose.aspx?new=true&mailto=" & Server.HtmlEncode(Server.UrlEncode("" & msg.From.EMail)) & """>" & Server.HtmlEncode("" & msg.From.Name) & "</a>"
        End If

        ' Only High and Low priority get an icon before the subject.
        Select Case msg.Priority
            Case MessagePriority.High
                sPriorityIcon = "<img src=images/phigh.gif width=13 height=13 align=absmiddle>&nbsp;"
            Case MessagePriority.Low
                sPriorityIcon = "<img src=images/plow.gif width=11 height=14 align=absmiddle>&nbsp;"
            Case Else
                sPriorityIcon = ""
        End Select

        lblSender.Text = sFrom
        lblSenderEmail.Text = Server.HtmlEncode("" & msg.From.EMail)
        lblSubject.Text = sPriorityIcon & Server.HtmlEncode("" & msg.Subject)
        lblDate.Text = Server.HtmlEncode("" & msg.Date)
        ' Rendered without headers, since the labels above already show them.
        lblBody.Text = New MessageViewer(msg, False).ToString

        For Each attachment In msg.Attachments
            ' iCount is the 1-based position of the attachment; getattachment.aspx gets it as
            ' "aid" together with msgid.
            iCount += 1


            sContentType = attachment.ContentType


            ' Icon name comes from the content type: "application/pdf" becomes
            ' "application.pdf.gif", with at.gif used when no such file exists.
            sIcon = sContentType.Replace("/", ".") & ".gif"

            If File.Exists(appPath & "images\mime\" & sIcon) Then
                sIcon = "<img src=""images/mime/" & sIcon & """ width=16 height=16 align=absmiddle> "
            Else
                sIcon = "<img src=""images/at.gif"" width=16 height=16 align=absmiddle> "
            End If


            sAttachmentName = Server.HtmlEncode("" & attachment.ProposedFilename)

            ' Text and message attachments are stored in session under a random key and opened
            ' through viewattachment.aspx in a new window; all others link by message and
            ' position.
            If sContentType.StartsWith("text/html") Or sContentType.StartsWith("text/plain") Or sContentType.StartsWith("message") Then
                Dim key As String = Guid.NewGuid.ToString()
                Session.Item("devInboxAtt-" & key) = attachment.GetBinaryData
                With lblAttachments
                    .Text &= sIcon & "<a href=""viewattachment.aspx?type=" & Server.HtmlEncode(Server.UrlEncode(sContentType)) & _
                    "&aid=" & key & """ target=_blank>" & sAttachmentName & "</a>" & _
                    " (" & GetSizeText(attachment.FileSize) & ")&nbsp;&nbsp;"
                End With
            Else
                With lblAttachments
                    lblAttachments.Text &= sIcon & _
                      "<a href=""getattachment.aspx?msgid=" & iMsgID & "&aid=" & iCount & """>" & _
                            sAttachmentName & "</a>" & _
                            " (" & GetSizeText(attachment.FileSize) & ")&nbsp;&nbsp;"
                End With
            End If
        Next

        Inbox.Disconnect()
    End Sub


    ''' <summary>
    ''' Builds the quoted block placed above the original body for reply and forward, so msg must
    ''' already be loaded.
    ''' </summary>
    Public Function GetReplyHeader()
        Dim sHeader As String
        sHeader &= "<br><br><br>"
        sHeader &= "----- Original Message -----<br>"
        sHeader &= "<b>From</b>: " & Server.HtmlEncode(msg.To.ToString) & "<br>"
        sHeader &= "<b>Sent</b>: " & Server.HtmlEncode("" & msg.Date) & "<br>"
        sHeader &= "<b>Subject</b>: " & Server.HtmlEncode("" & msg.Subject) & "<br><br>"
        Return sHeader
    End Function

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        ' "-" binds tighter than "&", so msgid 4 redirects to "read.aspx?msgid=3".
        Response.Redirect("read.aspx?msgid=" & iMsgID - 1)
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        Response.Redirect("read.aspx?msgid=" & iMsgID + 1)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        ' Reconnects because Page_Load already disconnected; the 1-based msgid is passed as is,
        ' and the stored message list in session is blanked afterwards.
        CheckLogin()
        Inbox.DeleteMessage(iMsgID, True)
        Inbox.Disconnect()
        Session("devInboxMessages") = ""
        GoToInbox()
    End Sub

    Private Sub cmdInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInbox.Click
        Me.GoToInbox()
    End Sub


    Private Sub cmdReply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReply.Click
        ' Reply reuses the loaded message: the original sender becomes the only recipient, the
        ' body becomes header plus HTML, attachments are dropped, and compose.aspx picks it up
        ' from session.
        msg.To.Clear()
        msg.To.Add(msg.From)
        msg.Subject = "RE: " & msg.Subject
        msg.HTMLMessage.Body = GetReplyHeader() & msg.AsHTML
        msg.Attachments.Clear()
        Session("devInboxMessage") = msg
        Response.Redirect("compose.aspx?reply=true")
    End Sub

    Private Sub cmdForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdForward.Click
        msg.To.Clear()
        ' Forward clears recipients and sender but keeps the attachments.
        msg.From.EMail = ""
        msg.From.Name = ""
        msg.Subject = "FW: " & msg.Subject
        msg.HTMLMessage.Body = GetReplyHeader() & msg.AsHTML
        Session("devInboxMessage") = msg
        Response.Redirect("compose.aspx?reply=true")
    End Sub

    Sub GoToInbox()
        ' Returns to the inbox page number kept in session under "devInboxPage".
        Response.Redirect("inbox.aspx?page=" & Session("devInboxPage"))
    End Sub
End Class
End Namespace
