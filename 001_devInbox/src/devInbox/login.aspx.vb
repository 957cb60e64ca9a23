Imports devBiz.Net.Mail
Namespace devInbox
''' <summary>
''' Login form whose server and user name are kept in session for the other pages and offered again
''' on the next visit.
''' </summary>
Public Class WebForm1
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

    Protected WithEvents lblMsg As System.Web.UI.WebControls.Label
    Protected WithEvents cmdLogin As System.Web.UI.WebControls.Button
    Protected WithEvents fv2 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents fv1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtUsername As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtServer As System.Web.UI.WebControls.TextBox

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Prefilled only on the first request, so a postback keeps what the user typed.
        If Not Page.IsPostBack Then
            txtServer.Text = Session("devInboxServer")
            txtUsername.Text = Session("devInboxUserName")

            ' The "msg" query value carries error text, such as the LastError that read.aspx
            ' sends, and is HTML-encoded before display.
            If Not Request("msg") = "" Then
                lblMsg.Text = Server.HtmlEncode(Request("msg"))
            End If
        End If
    End Sub

    Private Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogin.Click
        Session("devInboxServer") = Me.txtServer.Text
        Session("devInboxUserName") = Me.txtUsername.Text
        ' The password is read from the raw posted field "txtpassword", not from a server control.
        Session("devInboxPassword") = Request("txtpassword")

        ' Passing True ends the response here; the inbox opens at page 1.
        Response.Redirect("inbox.aspx?page=1", True)
    End Sub
End Class
End Namespace
