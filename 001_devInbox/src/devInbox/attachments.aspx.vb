' Lets a signed-in user add and remove attachments on a mail message being composed, which is held
' in session state under "devInboxMessage". Page_Load reloads that message on every request, and
' each button handler changes its attachment collection, writes it back to the session and redraws
' the list. OK returns to the compose page.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace devInbox
Public Class attachments
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents txtFile As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents cmdOK As System.Web.UI.WebControls.Button
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents cmdAttach As System.Web.UI.WebControls.Button
    Protected WithEvents lstAttachments As System.Web.UI.WebControls.ListBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents cmdRemove As System.Web.UI.WebControls.Button

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Dim msg As devBiz.Net.Mail.MailMessage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A missing or empty user name sends the visitor to the login page before the message is
        ' read.
        If Session("devInboxUserName") = "" Then
            Response.Redirect("login.aspx")
        End If

        msg = Session("devInboxMessage")

        ' The list is filled only on first load; after a postback each handler redraws it itself
        ' once it has changed the collection.
        If IsPostBack = False Then
            DisplayAttachments()
        End If
    End Sub

    Private Sub cmdAttach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAttach.Click
        Dim newAttachment As New devBiz.Net.Mail.Attachment
        If Not (txtFile.PostedFile Is Nothing OrElse txtFile.PostedFile.FileName = "") Then
            ' FileInfo.Name keeps only the last path segment, so a client path such as
            ' "C:\docs\a.pdf" is stored as "a.pdf".
            newAttachment.FileName = (New IO.FileInfo(txtFile.PostedFile.FileName)).Name
            newAttachment.LoadFromStream(txtFile.PostedFile.InputStream)
            ' The MIME type is looked up from the extension alone, e.g. ".pdf".
            newAttachment.ContentType = devBiz.Net.Mail.MimeInfo.GetMimeType((New IO.FileInfo(txtFile.PostedFile.FileName)).Extension)

            msg.Attachments.Add(newAttachment)
            Session("devInboxMessage") = msg
        End If
        DisplayAttachments()
    End Sub

    Sub DisplayAttachments()
        Dim att As devBiz.Net.Mail.Attachment, sFileName As String

        lstAttachments.Items.Clear()

        ' Rows are added in collection order, so list index i matches attachment i, which
        ' cmdRemove_Click relies on.
        For Each att In msg.Attachments
            sFileName = (New IO.FileInfo(att.FileName)).Name

            lstAttachments.Items.Add(sFileName & " (" & utils.GetSizeText(att.FileSize) & ")")
        Next
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Dim i As Integer

        i = lstAttachments.SelectedIndex
        ' SelectedIndex is -1 when no row is selected, so nothing is removed.
        If i >= 0 Then
            msg.Attachments.RemoveAt(i)
        End If

        Session("devInboxMessage") = msg

        DisplayAttachments()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Session("devInboxMessage") = msg
        ' The incoming "reply" value is passed on so the compose page keeps its reply context.
        Response.Redirect("compose.aspx?reply=" & Request("reply"))
    End Sub
End Class
End Namespace
