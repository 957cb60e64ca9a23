Namespace devInbox
    Public Class inbox
        Inherits System.Web.UI.Page
        Protected WithEvents cmdLogout As System.Web.UI.WebControls.Button
        Protected WithEvents cmdDelete As System.Web.UI.WebControls.Button
        Protected WithEvents cmdRefresh As System.Web.UI.WebControls.Button
        Protected WithEvents cmdCompose As System.Web.UI.WebControls.Button
        Protected WithEvents lblInbox As System.Web.UI.WebControls.Label
        Protected WithEvents lblSummary As System.Web.UI.WebControls.Label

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
        ''' Connected separately in DisplayMessages and cmdDelete_Click, each time from the
        ''' credentials CheckLogin reads.
        ''' </summary>
        Dim mailbox As New devBiz.Net.Mail.POP3
        Dim msg As devBiz.Net.Mail.MailMessage
        Dim sServer, sUserName, sPassword As String
        Dim sSortBy As String

        ''' <summary>
        ''' The list is built on every request; on a Delete postback cmdDelete_Click runs afterwards
        ''' and rebuilds it, so the label ends up showing the list after deletion.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            'Put user code to initialize the page here

            CheckLogin()
            DisplayMessages()

        End Sub

        ''' <summary>
        ''' Only checks the session; the mailbox connection is made later by the callers of the
        ''' mailbox.
        ''' </summary>
        Public Sub CheckLogin()
            sServer = Session("devInboxServer")
            sUserName = Session("devInboxUserName")
            sPassword = Session("devInboxPassword")

            If sUserName = "" Then
                Response.Redirect("login.aspx")
            End If
        End Sub

        Public Sub DisplayMessages()

            Const iPageSize = 10
            Dim i As Integer
            Dim iPageCount As Integer

            Dim iPage As Integer

            Dim k As Integer
            Dim sFrom, sSubject, sDate, sAttachment, sPriority, sSize, sSelect, sPrevious, sNext As String

            mailbox.Host = sServer
            mailbox.Username = sUserName
            mailbox.Password = sPassword
            If mailbox.Connect <> True Then
                mailbox.Disconnect()
                Response.Redirect("login.aspx?msg=" & mailbox.LastError)
            End If

            ' A missing page parameter converts to 0, and 0 is treated as page 1.
            iPage = Request("page")
            If iPage = 0 Then
                iPage = 1
            End If

            ' Stored so the compose page's GoToInbox can return to this page.
            Session("devInboxPage") = iPage

            ' Page and PageSize are set before PageCount, PageStart and PageEnd are read below.
            mailbox.PageSize = iPageSize
            mailbox.Page = iPage

            iPageCount = mailbox.PageCount

            Dim strHTML As String
            strHTML = "<table cellspacing=""0"" cellpadding=""2"" rules=""all"" bordercolor=""#CC9966"" border=""1"" id=""dg"" style=""background-color:White;border-color:#CC9966;border-width:1px;border-style:None;font-family:Verdana, Arial;font-size:X-Small;width:100%;border-collapse:collapse;""><tr style=""color:#000099;background-color:White;font-weight:bold;""><td width=3%>&nbsp;</td><td width=2%>&nbsp;</td><td width=30%>Sender</td><td>Subject</td><td width=10%>Date</td><td width=5% nowrap>Size</td></tr>"

            If mailbox.NumberOfMessages > 0 Then
                ' PageStart and PageEnd are 0-based, so 1 is added for display; e.g. PageStart 10
                ' and PageEnd 19 show as "11 to 20".
                lblSummary.Text = "Total " & mailbox.NumberOfMessages & " messages. Showing " & mailbox.PageStart + 1 & " to " & mailbox.PageEnd + 1 & "."
            Else
                lblSummary.Text = "Your inbox is empty."
            End If

            Try
                ' Loops over the inclusive range of 0-based indexes. Links and checkbox values use
                ' i + 1, the 1-based number that read.aspx, getattachment.aspx and cmdDelete_Click
                ' receive.
                For i = mailbox.PageStart To mailbox.PageEnd
                    msg = mailbox(i)

                    ' From
                    If msg.From.Name = "" Then
                        ' The sender link opens compose with new=true and the sender's address,
                        ' starting a new draft addressed to that sender; when no display name is
                        ' set, the address itself is the link text.
                        sFrom = "<a href=""compose.aspx?new=true&mailto=" & Server.UrlEncode(msg.From.EMail) & """>" & Server.HtmlEncode(msg.From.EMail) & "</a>"
                    Else
                        sFrom = "<a href=""compose.aspx?new=true&mailto=" & Server.UrlEncode(msg.From.EMail) & """>" & Server.HtmlEncode(msg.From.Name) & "</a>"
                    End If

                    ' Subject
                    sSubject = "<a href=""read.aspx?msgid=" & i + 1 & """>" & IIf(msg.Subject.Length > 0, Server.HtmlEncode(msg.Subject), "(no subject)") & "</a>"

                    ' Date
                    sDate = msg.Date
                    ' The text is cut at the first "+" and then at the first "-" to drop a
                    ' time-zone offset before parsing, e.g. a header ending in " +0100" loses that
                    ' part, and a parsed value is then shown as a short date.
                    k = InStr(sDate, "+")
                    If k <> 0 Then
                        sDate = Left(sDate, k - 1)
                    End If
                    k = InStr(sDate, "-")
                    If k <> 0 Then
                        sDate = Left(sDate, k - 1)
                    End If
                    ' If parsing fails, the trimmed header text is shown as is; it is HTML-encoded
                    ' when the row is built.
                    Try
                        Dim d As DateTime
                        d = DateTime.Parse(sDate)
                        sDate = d.ToShortDateString
                    Catch
                    End Try

                    ' Select
                    sSelect = "<input type=""checkbox"" name=""chkDel"" value=""" & i + 1 & """>"

                    ' Attachment
                    If msg.HasAttachments = True Then
                        sAttachment = "<img src=images/attachment.gif width=8 height=12 align=absmiddle>"
                    Else
                        sAttachment = ""
                    End If

                    ' Priority
                    Select Case msg.Priority
                        ' Only high and low priority get an icon; any other value leaves the cell
                        ' empty.
                        Case devBiz.Net.Mail.MessagePriority.High
                            sPriority = "<img src=images/phigh.gif width=13 height=13 align=absmiddle>"
                        Case devBiz.Net.Mail.MessagePriority.Low
                            sPriority = "<img src=images/plow.gif width=11 height=14 align=absmiddle>"
                        Case Else
                            sPriority = ""
                    End Select

                    ' Uses the same size formatting as the attachment list on the compose page.
                    sSize = utils.GetSizeText(msg.MessageSize)

                    strHTML = strHTML & "<tr><td>" & sSelect & sPriority & "</td><td>" & sAttachment & "</td><td>" & sFrom & "</td><td>" & sSubject & "</td><td align=right>" & Server.HtmlEncode(sDate) & "</td><td align=right nowrap>" & sSize & "</td></tr>"
                Next
            Finally
                ' The mailbox is disconnected even if reading a message throws; the pager below
                ' needs only iPage and iPageCount, which were read while connected.
                mailbox.Disconnect()
            End Try

            ' Previous is a link only after page 1 and Next only before the last page; e.g. page 3
            ' of 3 shows Next as plain text.
            If iPage > 1 Then
                sPrevious = "<a href=inbox.aspx?page=" & iPage - 1 & ">&lt; Previous " & iPageSize & "</a>"
            Else
                sPrevious = "&lt; Previous " & iPageSize
            End If

            If iPage < iPageCount Then
                sNext = "<a href=inbox.aspx?page=" & iPage + 1 & ">Next " & iPageSize & " &gt;</a>"
            Else
                sNext = "Next " & iPageSize & " &gt;"
            End If

            strHTML = strHTML & "<tr><td colspan=6 align=center style=""background-color:#FFFFCC;"">" & sPrevious & "&nbsp;&nbsp;" & sNext & "</td></tr>"

            strHTML = strHTML & "</table>"

            lblInbox.Text = strHTML

        End Sub

        ''' <summary>
        ''' Puts a blank draft in the session before redirecting, because compose.aspx without ?new
        ''' reuses whatever draft the session holds.
        ''' </summary>
        Private Sub cmdCompose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCompose.Click
            Session("devInboxMessage") = New devBiz.Net.Mail.MailMessage

            Response.Redirect("compose.aspx")
        End Sub

        ''' <summary>
        ''' Reconnects using the credentials CheckLogin loaded in Page_Load. Checked boxes all share
        ''' the name chkDel, so their values arrive comma-joined, e.g. "2,5" passes 2 and then 5 to
        ''' DeleteMessage.
        ''' </summary>
        Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
            Dim i As Integer

            mailbox.Host = sServer
            mailbox.Username = sUserName
            mailbox.Password = sPassword
            If mailbox.Connect <> True Then
                mailbox.Disconnect()
                Response.Redirect("login.aspx?msg=" & mailbox.LastError)
            End If

            If Request("chkDel") <> "" Then
                Dim sMsgIDs() As String = Split(Request("chkDel"), ",")
                For i = 0 To sMsgIDs.Length - 1
                    mailbox.DeleteMessage(CInt(sMsgIDs(i)), True)
                Next

            End If

            Session("devInboxMessages") = ""

            mailbox.Disconnect()

            ' A new POP3 object replaces the disconnected one, so DisplayMessages starts from a
            ' fresh instance and lists the mailbox after the deletions.
            mailbox = New devBiz.Net.Mail.POP3

            DisplayMessages()

        End Sub

        ''' <summary>
        ''' Only redirects to the login page; no session values are cleared here.
        ''' </summary>
        Private Sub cmdLogout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogout.Click
            Response.Redirect("login.aspx")
        End Sub
    End Class

End Namespace
