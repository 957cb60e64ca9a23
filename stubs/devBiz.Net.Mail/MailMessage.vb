' Stand-in for the devBiz.Net.Mail component's message classes, which this repository does not hold.
' MimeKit parses and builds the MIME; MailKit sends it.
Imports MailKit.Net.Smtp
Imports MailKit.Security

Public Class EmailAddress
    Public Name As String = ""
    Public EMail As String = ""

    Friend Shared Function FromMailbox(ByVal box As MailboxAddress) As EmailAddress
        Return New EmailAddress With {.Name = If(box.Name, ""), .EMail = box.Address}
    End Function

    Public Overrides Function ToString() As String
        If Name = "" Then Return EMail
        Return Name & " <" & EMail & ">"
    End Function
End Class

Public Class EmailAddressCollection
    Inherits List(Of EmailAddress)

    ' Adds a typed address, "Name <a@b>" or "a@b"; text that holds none adds nothing.
    Public Overloads Sub Add(ByVal address As String)
        Dim parsed As MailboxAddress = Nothing
        If MailboxAddress.TryParse(address, parsed) Then MyBase.Add(EmailAddress.FromMailbox(parsed))
    End Sub

    Public Overrides Function ToString() As String
        Return String.Join(", ", Me)
    End Function
End Class

Public Class MailPart
    Public ContentType As String = ""
    Public Body As String = ""
    Friend Data() As Byte = {}

    Public Function GetBodyWithBR() As String
        Return System.Net.WebUtility.HtmlEncode(Body).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>")
    End Function

    Public Function GetBinaryBody() As Byte()
        Return Data
    End Function
End Class

Public Class Attachment
    Public FileName As String = ""
    Public ContentType As String = ""
    Public ContentID As String = ""
    Public Location As String = ""
    Private Data() As Byte = {}

    Public ReadOnly Property FileSize() As Long
        Get
            Return Data.Length
        End Get
    End Property

    ' The name to save it under: its own, or one made up from its type.
    Public ReadOnly Property ProposedFilename() As String
        Get
            Dim extension As String = ".dat"
            If FileName <> "" Then Return FileName
            MimeTypes.TryGetExtension(ContentType, extension)
            Return "attachment" & extension
        End Get
    End Property

    Public Function GetBinaryData() As Byte()
        Return Data
    End Function

    Public Sub LoadFromStream(ByVal stream As Stream)
        Dim buffer As New MemoryStream
        stream.CopyTo(buffer)
        Data = buffer.ToArray()
    End Sub
End Class

Public Class AttachmentCollection
    Inherits List(Of Attachment)
End Class

Public Class SMTPServer
    Public Host As String
    Public Username As String
    Public Password As String
    Public LastError As String = ""
End Class

Public Class MailMessage
    Public From As New EmailAddress
    Public [To] As New EmailAddressCollection
    Public Subject As String = ""
    Public [Date] As String = ""
    Public Priority As MessagePriority = MessagePriority.Normal
    Public MessageSize As Long
    Public Attachments As New AttachmentCollection
    Public InlineAttachments As New AttachmentCollection
    Public DisplayableParts As New List(Of MailPart)
    Public HTMLMessage As New MailPart With {.ContentType = "text/html"}
    Public PlainMessage As New MailPart With {.ContentType = "text/plain"}
    Public SMTPServer As New SMTPServer

    Public ReadOnly Property HasAttachments() As Boolean
        Get
            Return Attachments.Count > 0
        End Get
    End Property

    Public ReadOnly Property AsHTML() As String
        Get
            If HTMLMessage.Body <> "" Then Return HTMLMessage.Body
            Return PlainMessage.GetBodyWithBR()
        End Get
    End Property

    Public Sub LoadMessageFromStream(ByVal stream As Stream)
        Load(MimeMessage.Load(stream))
    End Sub

    Friend Sub Load(ByVal message As MimeMessage)
        For Each box As MailboxAddress In message.From.Mailboxes.Take(1)
            From = EmailAddress.FromMailbox(box)
        Next
        [To].AddRange(message.To.Mailboxes.Select(AddressOf EmailAddress.FromMailbox))
        Subject = If(message.Subject, "")
        [Date] = If(message.Headers(HeaderId.Date), "").Trim()
        If message.Headers.Contains(HeaderId.XPriority) Then
            If message.XPriority < XMessagePriority.Normal Then Priority = MessagePriority.High
            If message.XPriority > XMessagePriority.Normal Then Priority = MessagePriority.Low
        ElseIf message.Importance <> MessageImportance.Normal Then
            Priority = If(message.Importance = MessageImportance.High, MessagePriority.High, MessagePriority.Low)
        End If
        AddEntity(message.Body)
    End Sub

    ' Sorts a body part into the displayable parts, the attachments and the HTML's resources.
    Private Sub AddEntity(ByVal entity As MimeEntity)
        Dim multi As Multipart = TryCast(entity, Multipart)
        If entity Is Nothing Then
        ElseIf TypeOf entity Is MultipartAlternative Then
            AddEntity(multi.OrderBy(Function(e) TextRank(If(TryCast(e, MultipartRelated)?.Root, e))).LastOrDefault())
        ElseIf TypeOf entity Is MultipartRelated Then
            Dim root As MimeEntity = CType(entity, MultipartRelated).Root
            AddEntity(root)
            For Each e As MimeEntity In multi.Where(Function(x) x IsNot root)
                InlineAttachments.Add(ToAttachment(e))
            Next
        ElseIf multi IsNot Nothing Then
            For Each e As MimeEntity In multi
                AddEntity(e)
            Next
        ElseIf entity.IsAttachment OrElse Not TypeOf entity Is MimePart OrElse Not (entity.ContentType.IsMimeType("text", "*") OrElse entity.ContentType.IsMimeType("image", "*")) Then
            Attachments.Add(ToAttachment(entity))
        Else
            Dim part As New MailPart With {.ContentType = entity.ContentType.MimeType.ToLowerInvariant(), .Data = Decode(entity).ToArray()}
            If TypeOf entity Is TextPart Then part.Body = CType(entity, TextPart).Text
            DisplayableParts.Add(part)
            If part.ContentType = "text/html" AndAlso HTMLMessage.Body = "" Then HTMLMessage.Body = part.Body
            If part.ContentType = "text/plain" AndAlso PlainMessage.Body = "" Then PlainMessage.Body = part.Body
        End If
    End Sub

    ' How rich a text part is: text/html before text/enriched before text/plain; 0 for others.
    Private Shared Function TextRank(ByVal entity As MimeEntity) As Integer
        Return Array.IndexOf({"text/plain", "text/enriched", "text/html"}, entity.ContentType.MimeType.ToLowerInvariant()) + 1
    End Function

    Private Shared Function ToAttachment(ByVal entity As MimeEntity) As Attachment
        Dim att As New Attachment With {.ContentType = entity.ContentType.MimeType.ToLowerInvariant(), .ContentID = If(entity.ContentId, "")}
        If entity.ContentLocation IsNot Nothing Then att.Location = entity.ContentLocation.OriginalString
        att.FileName = If(If(entity.ContentDisposition?.FileName, entity.ContentType.Name), "")
        att.LoadFromStream(Decode(entity))
        Return att
    End Function

    ' A part's decoded content; for a message/rfc822 part, the whole message.
    Private Shared Function Decode(ByVal entity As MimeEntity) As MemoryStream
        Dim data As New MemoryStream
        If TypeOf entity Is MessagePart Then
            CType(entity, MessagePart).Message.WriteTo(data)
        ElseIf TypeOf entity Is MimePart Then
            CType(entity, MimePart).Content.DecodeTo(data)
        End If
        data.Position = 0
        Return data
    End Function

    ' Builds the MIME message and sends it by plain SMTP on port 25, logging in where the server offers AUTH.
    Public Function Send() As Boolean
        Dim message As New MimeMessage
        Dim builder As New BodyBuilder
        Try
            message.From.Add(New MailboxAddress(From.Name, From.EMail))
            For Each address As EmailAddress In [To]
                message.To.Add(New MailboxAddress(address.Name, address.EMail))
            Next
            message.Subject = Subject
            If PlainMessage.Body <> "" Then builder.TextBody = PlainMessage.Body
            If HTMLMessage.Body <> "" Then builder.HtmlBody = HTMLMessage.Body
            For Each att As Attachment In Attachments
                builder.Attachments.Add(att.ProposedFilename, att.GetBinaryData(), ContentType.Parse(If(att.ContentType = "", "application/octet-stream", att.ContentType)))
            Next
            message.Body = builder.ToMessageBody()
            Using client As New SmtpClient
                client.Connect(SMTPServer.Host, 25, SecureSocketOptions.None)
                If client.Capabilities.HasFlag(SmtpCapabilities.Authentication) Then client.Authenticate(SMTPServer.Username, SMTPServer.Password)
                client.Send(message)
                client.Disconnect(True)
            End Using
            Return True
        Catch ex As Exception
            SMTPServer.LastError = ex.Message
            Return False
        End Try
    End Function
End Class
