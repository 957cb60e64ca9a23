Imports devBiz.Net.Mail
Imports System.Text
Namespace devInbox
Public Class MessageViewer
    ''' <summary>
    ''' Message whose displayable parts and, optionally, headers are rendered by ToString.
    ''' </summary>
    Private mMsg As MailMessage
    Private mDisplayHeaders As Boolean
    Public Sub New(ByVal message As MailMessage, ByVal displayHeaders As Boolean)
        mMsg = message
        mDisplayHeaders = displayHeaders
    End Sub

    ''' <summary>
    ''' Builds an HTML fragment: an optional header block, then each displayable part in order, with
    ''' "&lt;hr&gt;" before every part except when nothing has been written yet. With headers on,
    ''' even the first part gets a rule under the header block.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim sBody As New StringBuilder
        If mDisplayHeaders Then
            ' Header values are HTML-encoded, and the "" & prefix turns a Nothing date or subject
            ' into an empty string before encoding.
            sBody.Append("<b>From:</b> " & System.Web.HttpUtility.HtmlEncode(mMsg.From.ToString) & "<br>")
            sBody.Append("<b>To:</b> " & System.Web.HttpUtility.HtmlEncode(mMsg.To.ToString) & "<br>")
            sBody.Append("<b>Date:</b> " & System.Web.HttpUtility.HtmlEncode("" & mMsg.Date) & "<br>")
            sBody.Append("<b>Subject:</b> " & System.Web.HttpUtility.HtmlEncode("" & mMsg.Subject) & "<br>")
        End If
        Dim part As MailPart
        For Each part In mMsg.DisplayableParts
            Dim [ctype] As String = "" & part.ContentType
            ' Lowercased with a fixed culture so that, for example, "Text/HTML" matches the
            ' "text/html" case below.
            [ctype] = [ctype].ToLower(devBiz.Net.Mail.Utils.MailUtils.EnglishCulture)
            ' A part with no content type is treated as plain text and reaches the Case Else
            ' branch.
            If [ctype] = "" Then [ctype] = "text/plain"


            If sBody.Length > 0 Then
                sBody.Append("<hr>")
            End If
            'Special handling
            If [ctype].StartsWith("text") Then
                Dim html As String
                Select Case [ctype]
                    Case "text/html"
                        ' Inline attachments are rewritten first, then regular attachments, so a
                        ' cid reference to either collection points at getimg.aspx and its data is
                        ' in session before sanitizing.
                        html = ReplaceCIDs(part.Body, mMsg.InlineAttachments)
                        'Handle all the inline attachments that are inside the actual message
                        html = ReplaceCIDs(html, mMsg.Attachments)
                        'Now plug the html in, with its scripts and other active content taken out
                        sBody.Append(New Ganss.Xss.HtmlSanitizer().Sanitize(html))
                    Case "text/enriched", "text/richtext"
                        sBody.Append(devBiz.Net.Mail.Codecs.RichtextCodec.RichtextToHtml(part.Body))

                    Case Else
                        sBody.Append(part.GetBodyWithBR)
                End Select
            ElseIf [ctype].StartsWith("image") Then
                ' Each image part gets a new random key on every render and its bytes go into
                ' session under "devInboxInline-" plus that key, the same prefix ReplaceCIDs uses,
                ' so getimg.aspx can serve both.
                Dim key As String = Guid.NewGuid.ToString()
                System.Web.HttpContext.Current.Session.Item("devInboxInline-" & key) _
                   = part.GetBinaryBody
                sBody.Append("<img src=getimg.aspx?cid=" & key & ">")
            Else
                ' Unknown types are shown as a label only, with the type name encoded.
                sBody.Append("<b>Unhandled Type</b>: " & System.Web.HttpUtility.HtmlEncode([ctype]))
            End If
        Next

        Return sBody.ToString
    End Function


    ''' <summary>
    ''' Rewrites references to each attachment into getimg.aspx URLs and stores the attachment bytes
    ''' in session under that key. For example, Content-ID "img1" turns "cid:img1" into
    ''' "getimg.aspx?cid=img1".
    ''' </summary>
    Public Function ReplaceCIDs(ByVal Body As String, ByVal InlineAttachments As AttachmentCollection) As String

        Dim att As Attachment

        For Each att In InlineAttachments
            ' A part with neither a Content-ID nor a location is not one that the HTML refers to.
            If att.ContentID = "" And att.Location = "" Then Continue For

            Dim key As String = att.ContentID
            ' Without a Content-ID the Location is matched in src and background attributes. The
            ' quoted form is replaced first, so src="a.png" becomes src=getimg.aspx?cid=a.png and
            ' the quotes are dropped.
            If key = "" Then
                key = att.Location

                Body = Body.Replace("src=""" & key & """", "src=getimg.aspx?cid=" & key)
                Body = Body.Replace("src=" & key, "src=getimg.aspx?cid=" & key)
                Body = Body.Replace("background=""" & key & """", "background=getimg.aspx?cid=" & key)
                Body = Body.Replace("background=" & key, "background=getimg.aspx?cid=" & key)

            Else
                Body = Body.Replace("cid:" & key, "getimg.aspx?cid=" & key)
            End If


            ' Stored for every attachment with an ID or location, whether or not the HTML actually
            ' referred to it.
            System.Web.HttpContext.Current.Session.Item("devInboxInline-" & key) _
               = att.GetBinaryData
        Next
        Return Body
    End Function
End Class
End Namespace
