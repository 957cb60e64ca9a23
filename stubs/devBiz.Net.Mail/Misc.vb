' Stand-in for the devBiz.Net.Mail component's small helpers, which this repository does not hold.
Imports System.Text.RegularExpressions

Public Enum MessagePriority
    High
    Normal
    Low
End Enum

Public Class MimeInfo
    ' The media type of a file extension such as ".txt".
    Public Shared Function GetMimeType(ByVal extension As String) As String
        Return MimeTypes.GetMimeType("file" & extension)
    End Function
End Class

Namespace Utils
    Public Class MailUtils
        Public Shared ReadOnly EnglishCulture As New System.Globalization.CultureInfo("en-US")
    End Class
End Namespace

Namespace Codecs
    Public Class RichtextCodec
        Private Shared ReadOnly Tags As New Dictionary(Of String, String) From {{"bold", "b"}, {"italic", "i"}, {"underline", "u"}, {"fixed", "tt"}}

        ' text/enriched as HTML: "<<" is "<", n line breaks are n-1 <br>, unknown commands are dropped.
        Public Shared Function RichtextToHtml(ByVal text As String) As String
            Dim html As New System.Text.StringBuilder
            For Each m As Match In Regex.Matches(text.Replace(vbCrLf, vbLf), "<<|<(/?)([\w-]+)>|\n+|[^<\n]+|<")
                Dim tag As String = Nothing
                If m.Value = "<<" Then
                    html.Append("&lt;")
                ElseIf m.Groups(2).Success Then
                    If Tags.TryGetValue(m.Groups(2).Value.ToLowerInvariant(), tag) Then html.Append("<" & m.Groups(1).Value & tag & ">")
                ElseIf m.Value(0) = vbLf Then
                    html.Append(If(m.Length = 1, " ", String.Concat(Enumerable.Repeat("<br>", m.Length - 1))))
                Else
                    html.Append(System.Net.WebUtility.HtmlEncode(m.Value))
                End If
            Next
            Return html.ToString()
        End Function
    End Class
End Namespace
