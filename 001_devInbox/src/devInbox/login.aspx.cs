/*
 * Collects server and username, prefilling them from the session on first view, and on submit
 * stores server, username and password in session before moving to the first inbox page. The
 * password comes from the raw request field "txtpassword", not a server control. Other pages read
 * these three session keys to connect, and return here with a "msg" query value when connection
 * fails.
 */
using System ;
using System.ComponentModel ;
using System.Web ;
using System.Web.SessionState ;
using System.Web.UI ;
using System.Web.UI.WebControls ;
using System.Web.UI.HtmlControls ;

namespace devInbox
{
	public class login : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.TextBox txtServer;
		protected System.Web.UI.WebControls.RequiredFieldValidator fv1;
		protected System.Web.UI.WebControls.TextBox txtUsername;
		protected System.Web.UI.WebControls.RequiredFieldValidator fv2;
		protected System.Web.UI.WebControls.Label lblMsg;
		protected System.Web.UI.WebControls.Button cmdLogin;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack)
			{
				// The cast yields null on a first visit, which leaves the box empty.
				txtServer.Text = (string)Session["devInboxServer"];
				txtUsername.Text = (string)Session["devInboxUserName"];

				// Error text passed by other pages is HTML-encoded before display.
				if (Request["msg"] != null) { lblMsg.Text = Server.HtmlEncode(Request["msg"]); }

			}
		}

		#region Web Form Generated Code
		
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.cmdLogin.Click += new System.EventHandler(this.cmdLogin_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void cmdLogin_Click(object sender, System.EventArgs e)
		{
			Session["devInboxServer"] = txtServer.Text;
			Session["devInboxUserName"] = txtUsername.Text;
			Session["devInboxPassword"] = Request["txtpassword"];

			// true ends the response here, so nothing after this runs.
			Response.Redirect("inbox.aspx?page=1", true);
		}
	}
}
