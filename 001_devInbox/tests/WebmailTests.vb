Imports MimeKit

' The webmail's jobs, driven over HTTP through the host and mail servers that run.sh starts.
Public Class WebmailTests
    ''' <summary>
    ''' Mail turns each vbLf into vbCrLf, so this becomes a text/plain part whose empty line ends
    ''' the header and whose body is two lines.
    ''' </summary>
    Private Const Plain As String = "Content-Type: text/plain" & vbLf & vbLf & "Hello Bob," & vbLf & "see you." & vbLf

    ' HTML with a CID image and a script as the richest alternative, a text attachment, a binary one and an HTML one.
    Private Const Rich As String = "Content-Type: multipart/mixed; boundary=m" & vbLf & vbLf &
        "--m" & vbLf & "Content-Type: multipart/alternative; boundary=a" & vbLf & vbLf &
        "--a" & vbLf & "Content-Type: text/plain" & vbLf & vbLf & "plain version" & vbLf &
        "--a" & vbLf & "Content-Type: multipart/related; boundary=r" & vbLf & vbLf &
        "--r" & vbLf & "Content-Type: text/html" & vbLf & vbLf & "<p>html version <img src=""cid:logo@x""></p><script>track()</script>" & vbLf &
        "--r" & vbLf & "Content-Type: image/gif" & vbLf & "Content-ID: <logo@x>" & vbLf & "Content-Transfer-Encoding: base64" & vbLf & vbLf & "R0lGODlhAQABAAAAACw=" & vbLf &
        "--r--" & vbLf & "--a--" & vbLf &
        "--m" & vbLf & "Content-Type: text/plain" & vbLf & "Content-Disposition: attachment; filename=note.txt" & vbLf & vbLf & "a note" & vbLf &
        "--m" & vbLf & "Content-Type: application/octet-stream" & vbLf & "Content-Disposition: attachment; filename=data.bin" & vbLf & "Content-Transfer-Encoding: base64" & vbLf & vbLf & "AAECAw==" & vbLf &
        "--m" & vbLf & "Content-Type: text/html" & vbLf & "Content-Disposition: attachment; filename=page.html" & vbLf & vbLf & "<b>Hi</b><script>track()</script>" & vbLf &
        "--m--" & vbLf

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts on an empty mailbox. The test
    ''' parallelization switched off in Helpers keeps two tests from using it at once.
    ''' </summary>
    Public Sub New()
        Mailbox.Empty()
    End Sub

    ''' <summary>
    ''' A fresh sign-in on the empty mailbox is redirected to the first inbox page.
    ''' </summary>
    <Fact> Public Sub SignInLeadsToTheInbox()
        Dim b As Browser = Browser.SignIn()
        Assert.EndsWith("inbox.aspx?page=1", b.Url)
        Assert.Contains("Your inbox is empty.", b.Page)
    End Sub

    ''' <summary>
    ''' A wrong password comes back to login.aspx with a message. Blank fields sign nobody in, so a
    ''' later inbox.aspx request is redirected to login.aspx.
    ''' </summary>
    <Fact> Public Sub WrongPasswordOrMissingFieldsStayOnSignIn()
        Dim b As Browser = Browser.SignIn(password:="wrong")
        Assert.Contains("login.aspx?msg=", b.Url)
        Assert.NotEqual("", b.Field("lblMsg"))

        b = New Browser
        b.Get("login.aspx")
        b.Post("txtServer", "", "txtUsername", "", "txtpassword", "", "cmdLogin", "Sign in")
        b.Get("inbox.aspx")
        Assert.EndsWith("/login.aspx", b.Url)
    End Sub

    ''' <summary>
    ''' The four messages here plus seven from the loop make 11. With ten a page, the first page
    ''' lists msgid 1 to 10 and the second lists only 11.
    ''' </summary>
    <Fact> Public Sub InboxShowsTenMessagesAPage()
        Deliver(Mail("", Plain), Mail("Urgent", "X-Priority: 1" & vbLf & Plain), Mail("Later", "X-Priority: 5" & vbLf & Plain), Mail("Files", Rich))
        For i As Integer = 5 To 11
            Deliver(Mail("Message " & i, Plain))
        Next
        Dim b As Browser = Browser.SignIn()
        Assert.Contains("Total 11 messages. Showing 1 to 10.", b.Page)
        Assert.Contains("<a href=""compose.aspx?new=true&mailto=alice%40localhost"">Alice</a>", b.Page)
        ' The first delivered message has an empty subject. Deliver keeps the order, so it is
        ' msgid 1 and shows as (no subject).
        Assert.Contains("<a href=""read.aspx?msgid=1"">(no subject)</a>", b.Page)
        Assert.Contains("<a href=""read.aspx?msgid=10"">Message 10</a>", b.Page)
        Assert.DoesNotContain("msgid=11", b.Page)
        ' X-Priority 1 and 5 show the high and low priority icons, and the Rich message with its
        ' attachments shows the attachment icon.
        Assert.Contains("phigh.gif", b.Page)
        Assert.Contains("plow.gif", b.Page)
        Assert.Contains("attachment.gif", b.Page)
        ' The date is checked in this process's short date format, with no time part.
        Assert.Contains(">" & New DateTime(2026, 12, 14).ToShortDateString() & "<", b.Page)
        Assert.Contains(">1 K<", b.Page)
        ' On page 1 Previous is plain text and only Next is a link; page 2 below has it the other
        ' way round.
        Assert.Contains("&lt; Previous 10&nbsp;&nbsp;<a href=inbox.aspx?page=2>Next 10 &gt;</a>", b.Page)

        b.Get("inbox.aspx?page=2")
        Assert.Contains("Total 11 messages. Showing 11 to 11.", b.Page)
        Assert.Contains("<a href=inbox.aspx?page=1>&lt; Previous 10</a>&nbsp;&nbsp;Next 10 &gt;<", b.Page)
    End Sub

    ''' <summary>
    ''' With the inbox empty, both paging labels are plain text. Refresh then picks up a message
    ''' delivered after sign-in.
    ''' </summary>
    <Fact> Public Sub InboxRefreshComposeAndLogout()
        Dim b As Browser = Browser.SignIn()
        Assert.Contains("&lt; Previous 10&nbsp;&nbsp;Next 10 &gt;<", b.Page)
        Deliver(Mail("New", Plain))
        b.Post("cmdRefresh", "Refresh")
        Assert.Contains("Total 1 messages. Showing 1 to 1.", b.Page)
        b.Post("cmdCompose", "Compose")
        Assert.EndsWith("/compose.aspx", b.Url)
        Assert.Equal("", b.Field("txtTo"))
        b.Get("inbox.aspx")
        b.Post("cmdLogout", "Logout")
        Assert.EndsWith("/login.aspx", b.Url)
    End Sub

    ''' <summary>
    ''' chkDel is posted twice, checking messages 1 and 3, so POP3 must then show only Two left.
    ''' </summary>
    <Fact> Public Sub DeleteRemovesTheCheckedMessages()
        Deliver(Mail("One", Plain), Mail("Two", Plain), Mail("Three", Plain))
        Dim b As Browser = Browser.SignIn()
        b.Post("chkDel", "1", "chkDel", "3", "cmdDelete", "Delete")
        Assert.Contains("Total 1 messages.", b.Page)
        Assert.Equal("Two", Messages().Single().Subject)
    End Sub

    ''' <summary>
    ''' Rich offers a text/plain part and a multipart/related HTML part. The page must show the
    ''' HTML, with its script removed and its cid: image pointed at getimg.aspx. As the only
    ''' message, it has both Prev and Next disabled.
    ''' </summary>
    <Fact> Public Sub ReadShowsTheMessageAndItsAttachments()
        Deliver(Mail("Rich", "X-Priority: 1" & vbLf & Rich))
        Dim b As Browser = Browser.SignIn()
        b.Get("read.aspx?msgid=1")
        Assert.Contains(">Alice</a>", b.Field("lblSender"))
        Assert.Equal("alice@localhost", b.Field("lblSenderEmail"))
        Assert.Contains("phigh.gif", b.Field("lblSubject"))
        Assert.EndsWith("Rich", b.Field("lblSubject"))
        Assert.Equal("Mon, 14 Dec 2026 10:00:00 +0100", b.Field("lblDate"))
        Assert.Contains("<p>html version <img src=""getimg.aspx?cid=logo@x""></p>", b.Page)
        Assert.DoesNotContain("plain version", b.Page)
        Assert.DoesNotContain("track()", b.Page)
        Assert.Matches("name=""cmdPrev""[^<]*disabled", b.Page)
        Assert.Matches("name=""cmdNext""[^<]*disabled", b.Page)
        ' getimg.aspx must serve the decoded bytes of the part whose Content-ID is logo@x.
        Assert.Equal(Convert.FromBase64String("R0lGODlhAQABAAAAACw="), b.Bytes("getimg.aspx?cid=logo@x").Content.ReadAsByteArrayAsync().Result)

        ' The links are taken before leaving the page. They still work from the inbox because
        ' viewattachment.aspx reads the bytes from the session, not from the mailbox.
        Dim view As String = Regex.Match(b.Page, "viewattachment\.aspx\?type=text%2fplain&aid=[^""]+").Value
        Dim html As String = Regex.Match(b.Page, "viewattachment\.aspx\?type=text%2fhtml&aid=[^""]+").Value
        b.Post("cmdInbox", "Inbox")
        Assert.EndsWith("/inbox.aspx?page=1", b.Url)
        b.Get(view)
        ' The text/plain attachment is HTML-encoded inside a pre tag. The text/html one is
        ' sanitized, so its bold tag stays and its script goes.
        Assert.Contains("<pre>a note", b.Page)
        b.Get(html)
        Assert.Contains("<b>Hi</b>", b.Page)
        Assert.DoesNotContain("track()", b.Page)

        ' aid=2 names data.bin, the second of Rich's three attachments, served with its type, its
        ' quoted file name and its decoded body.
        Dim file As Net.Http.HttpResponseMessage = b.Bytes("getattachment.aspx?msgid=1&aid=2")
        Assert.Equal("application/octet-stream", file.Content.Headers.ContentType.MediaType)
        Assert.Equal("""data.bin""", file.Content.Headers.ContentDisposition.FileName)
        Assert.Equal(New Byte() {0, 1, 2, 3}, file.Content.ReadAsByteArrayAsync().Result)
    End Sub

    ''' <summary>
    ''' The first message has three displayable parts: plain text, text/enriched and an inline GIF.
    ''' The second carries a whole message as a message/rfc822 attachment.
    ''' </summary>
    <Fact> Public Sub ReadShowsEachKindOfBody()
        Deliver(Mail("Kinds", "Content-Type: multipart/mixed; boundary=m" & vbLf & vbLf &
            "--m" & vbLf & "Content-Type: text/plain" & vbLf & vbLf & "line one" & vbLf & "line two" & vbLf &
            "--m" & vbLf & "Content-Type: text/enriched" & vbLf & vbLf & "<bold>Hi</bold>" & vbLf & vbLf & "there <<" & vbLf &
            "--m" & vbLf & "Content-Type: image/gif" & vbLf & "Content-Disposition: inline" & vbLf & "Content-Transfer-Encoding: base64" & vbLf & vbLf & "R0lGODlhAQABAAAAACw=" & vbLf &
            "--m--" & vbLf),
            Mail("Forwarded", "Content-Type: multipart/mixed; boundary=m" & vbLf & vbLf & "--m" & vbLf & Plain &
            "--m" & vbLf & "Content-Type: message/rfc822" & vbLf & "Content-Disposition: attachment; filename=""inner.eml""" & vbLf & vbLf & Mail("Inner", Plain) & "--m--" & vbLf))
        Dim b As Browser = Browser.SignIn()
        b.Get("read.aspx?msgid=1")
        Assert.Contains("line one<br>line two", b.Page)
        ' In the enriched part the two line breaks become one <br>, and << becomes an escaped <.
        Assert.Contains("<b>Hi</b><br>there &lt;", b.Page)
        ' The inline GIF has no Content-ID, so the id in its link is matched only as hex digits
        ' and dashes.
        Dim image As String = Regex.Match(b.Page, "<img src=(getimg\.aspx\?cid=[0-9a-f-]+)>").Groups(1).Value
        Assert.Equal(Convert.FromBase64String("R0lGODlhAQABAAAAACw="), b.Bytes(image).Content.ReadAsByteArrayAsync().Result)
        Assert.Matches("name=""cmdPrev""[^<]*disabled", b.Page)
        Assert.DoesNotMatch("name=""cmdNext""[^<]*disabled", b.Page)

        ' Next moves to msgid 2, the last message, which enables Prev and disables Next.
        b.Post("cmdNext", "Next >")
        Assert.EndsWith("/read.aspx?msgid=2", b.Url)
        Assert.DoesNotMatch("name=""cmdPrev""[^<]*disabled", b.Page)
        Assert.Matches("name=""cmdNext""[^<]*disabled", b.Page)
        Dim view As String = Regex.Match(b.Page, "viewattachment\.aspx\?type=message%2frfc822&aid=[^""]+").Value
        Assert.Contains(">inner.eml</a> (1 K)", b.Field("lblAttachments"))
        ' Forward lists the attachment by name and size, without the link the read page gives it.
        b.Post("cmdForward", "Forward")
        Assert.Equal("inner.eml (1 K)<br>", b.Field("lblAttachments"))
        ' The view link taken from message 2 still shows the inner message after message 2 is
        ' deleted, since its bytes are kept in the session.
        b.Get("read.aspx?msgid=2")
        b.Post("cmdDelete", "Delete")
        Assert.Contains("Total 1 messages.", b.Page)
        Assert.Equal("Kinds", Messages().Single().Subject)
        b.Get(view)
        Assert.Contains("<b>Subject:</b> Inner<br><hr>Hello Bob,<br>see you.", b.Page)
    End Sub

    ''' <summary>
    ''' Reply addresses the sender, quotes the HTML alternative and drops the attachments. Forward
    ''' leaves To empty and carries all three attachments.
    ''' </summary>
    <Fact> Public Sub ReplyAndForwardFillInCompose()
        Deliver(Mail("Hello", Rich))
        Dim b As Browser = Browser.SignIn()
        b.Get("read.aspx?msgid=1")
        b.Post("cmdReply", "Reply")
        Assert.EndsWith("/compose.aspx?reply=true", b.Url)
        Assert.Equal("alice@localhost", b.Field("txtTo"))
        Assert.Equal("RE: Hello", b.Field("txtSubject"))
        Assert.Contains("----- Original Message -----", b.Field("Content"))
        Assert.Contains("html version", b.Field("Content"))
        Assert.Equal("(none)<br>", b.Field("lblAttachments"))

        b.Get("read.aspx?msgid=1")
        b.Post("cmdForward", "Forward")
        Assert.Equal("", b.Field("txtTo"))
        Assert.Equal("FW: Hello", b.Field("txtSubject"))
        Assert.Equal("note.txt (1 K)<br>data.bin (1 K)<br>page.html (1 K)<br>", b.Field("lblAttachments"))
    End Sub

    ''' <summary>
    ''' Bob's message goes to the test mailbox itself. WaitFor(1) is needed because delivery may not
    ''' be finished when the page answers.
    ''' </summary>
    <Fact> Public Sub ComposeSendsTheMessage()
        Dim b As Browser = Browser.SignIn()
        b.Get("compose.aspx?new=true&mailto=")
        b.Post("txtTo", "devinbox@localhost", "txtFromName", "Bob", "txtFromEmail", "bob@localhost", "txtSubject", "From the web", "Content", "Hi there", "cmdSend", "Send")
        Assert.Contains("Your email has been sent.", b.Page)
        WaitFor(1)
        Dim sent As MimeMessage = Messages().Single()
        Assert.Equal("From the web", sent.Subject)
        Assert.Equal("""Bob"" <bob@localhost>", sent.From.ToString())
        Assert.Contains("Hi there", sent.TextBody)

        ' A later compose fills To from mailto and refills the From name typed for the last send.
        b.Get("compose.aspx?new=true&mailto=carol%40localhost")
        Assert.Equal("carol@localhost", b.Field("txtTo"))
        Assert.Equal("Bob", b.Field("txtFromName"))
    End Sub

    <Fact> Public Sub ComposeReportsAnEmptyToAndAServerError()
        Dim b As Browser = Browser.SignIn()
        b.Post("cmdCompose", "Compose")
        b.Post("txtTo", "", "txtSubject", "Nobody", "cmdSend1", "Send")
        Assert.Equal("Please specify an email address to send your message to.", b.Field("lblMsg"))

        b = Browser.SignIn(server:="127.0.0.2")
        b.Get("compose.aspx?new=true&mailto=devinbox%40localhost")
        b.Post("txtFromEmail", "bob@localhost", "cmdSend", "Send")
        Assert.StartsWith("Your email couldn't be sent.", b.Field("lblMsg"))
        Assert.Empty(Messages())
    End Sub

    ''' <summary>
    ''' Files are uploaded on attachments.aspx and listed by name and size. a.txt is removed by
    ''' posting that list text, and OK returns to compose with only b.bin.
    ''' </summary>
    <Fact> Public Sub AttachmentsAreAddedRemovedAndSent()
        Dim b As Browser = Browser.SignIn()
        b.Post("cmdCompose", "Compose")
        b.Post("cmdAttachments", "Attachments")
        Assert.Contains("/attachments.aspx?reply=true", b.Url)
        b.Upload("a.txt", System.Text.Encoding.ASCII.GetBytes("hello"), "cmdAttach", "Attach")
        b.Upload("b.bin", New Byte() {1, 2, 3}, "cmdAttach", "Attach")
        Assert.Contains(">a.txt (1 K)</option>", b.Page)
        b.Post("lstAttachments", "a.txt (1 K)", "cmdRemove", "Remove")
        Assert.DoesNotContain("a.txt", b.Page)
        b.Post("cmdOK", "OK")
        Assert.Equal("b.bin (1 K)<br>", b.Field("lblAttachments"))

        b.Post("txtTo", "devinbox@localhost", "txtFromEmail", "bob@localhost", "cmdSend", "Send")
        WaitFor(1)
        ' The sent message must carry exactly one attachment, b.bin, with its three bytes intact.
        ' A later compose shows none, so the list is cleared after sending.
        Dim part As MimePart = Messages().Single().Attachments.OfType(Of MimePart)().Single()
        Assert.Equal("b.bin", part.FileName)
        Dim data As New System.IO.MemoryStream
        part.Content.DecodeTo(data)
        Assert.Equal(New Byte() {1, 2, 3}, data.ToArray())
        b.Get("compose.aspx")
        Assert.Equal("(none)<br>", b.Field("lblAttachments"))
    End Sub
End Class
