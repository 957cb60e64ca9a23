/*
 * Edits and sends the draft message held in session as XML. Page_Load rebuilds msg from the
 * session each request; on a postback it first copies the form fields back into msg and the
 * session, so the send and attachments buttons act on what is on screen. A first visit with "new"
 * in the query starts a fresh draft, optionally addressed from "mailto". The form is then refilled
 * from msg, and a successful send replaces the draft with a blank one.
 */
using System ;
using System.ComponentModel ;
using System.Web ;
using System.Web.SessionState ;
using System.Web.UI ;
using System.Web.UI.WebControls ;
using System.Web.UI.HtmlControls ;
using devBiz.Net.Mail ;

public class compose : System.Web.UI.Page
{
	protected System.Web.UI.WebControls.TextBox txtTo;
	protected System.Web.UI.WebControls.TextBox txtFromEmail;
	protected System.Web.UI.WebControls.TextBox txtFromName;
	protected System.Web.UI.WebControls.TextBox txtSubject;
	protected System.Web.UI.WebControls.Label lblAttachments;
	protected System.Web.UI.WebControls.Label lblMsg;
	protected System.Web.UI.HtmlControls.HtmlTextArea Content;
	protected System.Web.UI.HtmlControls.HtmlInputButton cmdAttachments;
	protected System.Web.UI.HtmlControls.HtmlInputButton cmdSend1;
	protected System.Web.UI.HtmlControls.HtmlInputButton cmdSend;

	private MailMessage msg = new MailMessage(); // XML stored in session

	private void Page_Load(object sender, System.EventArgs e)
	{
		string sLogin = "" + Session["devInboxUserName"];

		// Prefixing "" makes a missing session value "", so null and empty both redirect to login.
		if (sLogin == "") { Response.Redirect("login.aspx"); }

		msg.SetXML(Session["devInboxMessage"].ToString());			

		// Page_Load runs before click handlers, so the handlers already see the edited fields in
		// msg.
		if (this.IsPostBack)
		{
			SaveSender();
			SaveMessage();
		}
		else
		{
			// Reached from links such as compose.aspx?new=true&mailto=someone; the draft read from
			// session is discarded.
			if (("" + Request["new"]) != "")
			{
				msg = new MailMessage();
			
				if (("" + Request["mailto"]) != "")
				{
					msg.To.Add(Request["mailto"]);
				}
				// Stored at once so the attachments page finds this fresh draft.
				Session["devInboxMessage"] = msg.GetXML();
			}
		}

		DisplayMessage();
		DisplayAttachments();
	}

	private void SaveSender()
	{
		// Sender details live in their own session keys, apart from the draft, so they survive a
		// new or sent draft and refill the From boxes.
		Session["SenderName"] = txtFromName.Text;
		Session["SenderEmail"] = txtFromEmail.Text;
	}

	private void DisplayMessage()
	{
		// Only the first recipient is shown; SaveMessage clears To and writes this single box
		// back.
		if (msg.To.Count > 0) { txtTo.Text = msg.To[0].EMail; }

		txtSubject.Text = msg.Subject;

		if (Session["SenderName"] != null) { txtFromName.Text = Session["SenderName"].ToString(); }
		if (Session["SenderEmail"] != null) { txtFromEmail.Text = Session["SenderEmail"].ToString(); }

		// Only an empty text area takes the body from msg; on postback it keeps the posted text.
		if (Content.InnerHtml == "") { Content.InnerHtml = msg.AsHTML; } 
	}

	private void DisplayAttachments()
	{
		lblAttachments.Text = "";

		foreach (Attachment att in msg.Attachments)
		{
			lblAttachments.Text = lblAttachments.Text + att.FileName + " (" + utils.GetSizeText(att.FileSize) + ")<br>";
		}

		// Shows "(none)" when the loop added nothing.
		if (lblAttachments.Text == "") { lblAttachments.Text = "(none)<br>"; }
	}

	private void SaveMessage()
	{
		// Cleared first so repeated saves do not append the same address again.
		msg.To.Clear();
		msg.To.Add(txtTo.Text);
		msg.From.Name = txtFromName.Text;
		msg.From.EMail = txtFromEmail.Text;
		msg.Subject = txtSubject.Text;

		// The one text area feeds both the HTML and the plain body.
		msg.HTMLMessage.Body = Content.InnerText;
		msg.PlainMessage.Body = Content.InnerText;

		Session["devInboxMessage"] = msg.GetXML();
	}


	private void SendTheMessage()
	{
		SaveMessage();

		// Tested after SaveMessage, so an empty address is still stored in the draft.
		if (txtTo.Text == "")
		{
			lblMsg.Text = "Please specify an email address to send your message to.";
		}
		else
		{
			// Values stored by the login page; the same credentials are used for SMTP.
			string sServer = Session["devInboxServer"].ToString();
			string sUsername = Session["devInboxUserName"].ToString();
			string sPassword = Session["devInboxPassword"].ToString();

			msg.SMTPServer.Host = sServer;
			msg.SMTPServer.Username = sUsername;
			msg.SMTPServer.Password = sPassword;

			// On failure the draft stays in session for another try, and LastError is shown.
			if (!msg.Send())
			{
				lblMsg.Text = "Your email couldn't be sent.<br>devMail.Net returns an error:<br>" +
					"<br><i>" + msg.SMTPServer.LastError + "</i>";
			}
			else
			{
				lblMsg.Text = "Your email has been sent.";
				// A blank draft replaces the sent one in both msg and the session.
				msg = new MailMessage();
				Session["devInboxMessage"] = msg.GetXML();
			}
		}
	}

	private void GoToInbox()
	{
		Response.Redirect("inbox.aspx?page=" + Session["devInboxPage"]);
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
		this.cmdAttachments.ServerClick += new System.EventHandler(this.cmdAttachments_ServerClick);
		this.cmdSend1.ServerClick += new System.EventHandler(this.cmdSend1_ServerClick);
		this.cmdSend.ServerClick += new System.EventHandler(this.cmdSend_ServerClick);
		this.Load += new System.EventHandler(this.Page_Load);
	}
	#endregion


	private void cmdSend1_ServerClick(object sender, System.EventArgs e)
	{
		SendTheMessage();
	}

	private void cmdSend_ServerClick(object sender, System.EventArgs e)
	{
		SendTheMessage();
	}

	private void cmdAttachments_ServerClick(object sender, System.EventArgs e)
	{
		SaveMessage();
		// reply=true is carried back here by the attachments page's OK button.
		Response.Redirect("attachments.aspx?reply=true");
	}

}
