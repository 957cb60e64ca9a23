Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports MailKit.Net.Pop3
Imports MailKit.Security
Imports MimeKit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A browser session on the webmail that run.sh serves: it keeps the cookies and posts a page's form
' back with its hidden fields.
Public Class Browser
    Public Const Root As String = "http://127.0.0.1:8080/"
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Public Page As String
    Public Url As String

    Public Function [Get](ByVal path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, Root & path))
    End Function

    ' Name and value pairs, posted with the form's hidden fields.
    Public Function Post(ParamArray fields() As String) As String
        Return Upload(Nothing, Nothing, fields)
    End Function

    ' Posts the form with a file in its txtFile field.
    Public Function Upload(ByVal fileName As String, ByVal data() As Byte, ParamArray fields() As String) As String
        Dim form As New MultipartFormDataContent
        For Each m As Match In Regex.Matches(Page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form.Add(New StringContent(WebUtility.HtmlDecode(m.Groups(2).Value)), m.Groups(1).Value)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form.Add(New StringContent(fields(i + 1)), fields(i))
        Next
        If fileName IsNot Nothing Then form.Add(New ByteArrayContent(data), "txtFile", fileName)
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(Page, "<form [^>]*action=""([^""]*)""").Groups(1).Value)
        Return Send(New HttpRequestMessage(HttpMethod.Post, New Uri(New Uri(Url), action)) With {.Content = form})
    End Function

    Public Function Bytes(ByVal path As String) As HttpResponseMessage
        Return client.GetAsync(New Uri(New Uri(Url), path)).Result
    End Function

    Private Function Send(ByVal request As HttpRequestMessage) As String
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        Url = response.RequestMessage.RequestUri.ToString()
        Page = response.Content.ReadAsStringAsync().Result
        Return Page
    End Function

    ' The value of a text box or the inner HTML of a label or text area on the page.
    Public Function Field(ByVal id As String) As String
        Dim tag As Match = Regex.Match(Page, "<(\w+)([^>]*\sid=""" & id & """[^>]*)>(?:(.*?)</\1>)?", RegexOptions.Singleline)
        Dim value As Match = Regex.Match(tag.Groups(2).Value, "value=""([^""]*)""")
        Return WebUtility.HtmlDecode(If(value.Success, value.Groups(1).Value, tag.Groups(3).Value))
    End Function

    Public Shared Function SignIn(Optional ByVal server As String = "127.0.0.1", Optional ByVal password As String = Mailbox.Password) As Browser
        Dim b As New Browser
        b.Get("login.aspx")
        b.Post("txtServer", server, "txtUsername", Mailbox.User, "txtpassword", password, "cmdLogin", "Sign in")
        Return b
    End Function
End Class

' The test mailbox on the local postfix and dovecot.
Public Module Mailbox
    Public Const User As String = "devinbox"
    Public Const Password As String = "devinbox1"

    Private Function Open() As Pop3Client
        Dim client As New Pop3Client
        client.Connect("127.0.0.1", 110, SecureSocketOptions.None)
        client.Authenticate(User, Password)
        Return client
    End Function

    Public Sub Empty()
        Using client As Pop3Client = Open()
            If client.Count > 0 Then client.DeleteMessages(0, client.Count)
            client.Disconnect(True)
        End Using
    End Sub

    Public Function Count() As Integer
        Using client As Pop3Client = Open()
            Return client.Count
        End Using
    End Function

    Public Function Messages() As List(Of MimeMessage)
        Using client As Pop3Client = Open()
            Return Enumerable.Range(0, client.Count).Select(Function(i) client.GetMessage(i)).ToList()
        End Using
    End Function

    ' Waits until the mailbox holds count messages.
    Public Sub WaitFor(ByVal count As Integer)
        For i As Integer = 1 To 100
            If Mailbox.Count() >= count Then Return
            Threading.Thread.Sleep(200)
        Next
        Throw New TimeoutException("the mailbox did not get " & count & " messages")
    End Sub

    ' Sends each MIME text to the mailbox over SMTP, one after the other, so they keep their order.
    Public Sub Deliver(ParamArray texts() As String)
        Using client As New MailKit.Net.Smtp.SmtpClient
            client.Connect("127.0.0.1", 25, SecureSocketOptions.None)
            For Each text As String In texts
                Dim count As Integer = Mailbox.Count()
                client.Send(MimeMessage.Load(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(text))))
                WaitFor(count + 1)
            Next
        End Using
    End Sub

    ' A message from Alice to the mailbox.
    Public Function Mail(ByVal subject As String, ByVal headersAndBody As String) As String
        Return "From: Alice <alice@localhost>" & vbCrLf & "To: devinbox@localhost" & vbCrLf & "Subject: " & subject & vbCrLf &
            "Date: Mon, 14 Dec 2026 10:00:00 +0100" & vbCrLf & "MIME-Version: 1.0" & vbCrLf & headersAndBody.Replace(vbLf, vbCrLf)
    End Function
End Module
