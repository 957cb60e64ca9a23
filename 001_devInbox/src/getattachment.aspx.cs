using System ;
using System.ComponentModel ;
using System.Web ;
using System.Web.SessionState ;
using System.Web.UI ;
using System.Web.UI.WebControls ;
using System.Web.UI.HtmlControls ;
using devBiz.Net.Mail ;

public class getattachment : System.Web.UI.Page
{
	POP3 Inbox = new POP3();
	MailMessage msg = new MailMessage();
	string sServer;
	string sUserName;
	string sPassword;
	long iMsgID;

	private void Page_Load(object sender, System.EventArgs e)
	{
		CheckLogin();

		try
		{
			iMsgID = Convert.ToInt32(Request["msgid"]);

			Attachment attach;
			int iAID = Convert.ToInt32(Request["aid"]);

			msg = Inbox[(int)(iMsgID - 1)];

			attach = msg.Attachments[iAID - 1];

			Response.ContentType = "application/octet-stream";
			Response.AddHeader("Content-Disposition", "attachment; filename=\"" + attach.FileName + "\"");

			Response.BinaryWrite(attach.GetBinaryData());
		}
		finally
		{
			Inbox.Disconnect();
		}
	}

	#region Web Form Generated Code
	
	protected override void OnInit(EventArgs e)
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
		this.Load += new System.EventHandler(this.Page_Load);
	}
	#endregion


	private void CheckLogin()
	{
		sServer = (string)Session["devInboxServer"];
		sUserName = (string)Session["devInboxUserName"];
		sPassword = (string)Session["devInboxPassword"];
		
		if (sUserName == null || sUserName == "") { Response.Redirect("login.aspx"); }

		Inbox.Host = sServer;
		Inbox.Username = sUserName;
		Inbox.Password = sPassword;

		// Connect to the mail server
		if (!Inbox.Connect()) 
		{ 
			Inbox.Disconnect();
			Response.Redirect("login.aspx?msg=" + Inbox.LastError);
		}
	}
}
