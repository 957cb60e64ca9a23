/*
 * Lets the user add and remove file attachments on the draft message kept in session as XML, then
 * returns to the compose page. Each request rebuilds msg from that XML in Page_Load, and each
 * handler that changes the list writes the XML back so the next request sees the change. The list
 * box is refilled from msg after every change, so its item positions match msg.Attachments, which
 * removal relies on.
 */
using System ;
using System.ComponentModel ;
using System.Web ;
using System.Web.SessionState ;
using System.Web.UI ;
using System.Web.UI.WebControls ;
using System.Web.UI.HtmlControls ;
using System.IO ;
using devBiz.Net.Mail ;

public class attachments : System.Web.UI.Page
{
	protected System.Web.UI.WebControls.Label Label1;
	protected System.Web.UI.WebControls.Button cmdAttach;
	protected System.Web.UI.WebControls.ListBox lstAttachments;
	protected System.Web.UI.WebControls.Button cmdRemove;
	protected System.Web.UI.WebControls.Label Label2;
	protected System.Web.UI.WebControls.Button cmdOK;
	protected System.Web.UI.HtmlControls.HtmlInputFile txtFile;
	/// <summary>
	/// Rebuilt on every request from Session["devInboxMessage"]; changes are lost unless written
	/// back with GetXML.
	/// </summary>
	private MailMessage msg = new MailMessage(); // XML stored in session

	private void Page_Load(object sender, System.EventArgs e)
	{
		// Redirect(url) ends the response, so nothing below runs without a login.
		if (Session["devInboxUserName"] == null) { Response.Redirect("login.aspx"); }

		// A missing draft entry makes ToString throw; the inbox and compose pages store one before
		// linking here.
		msg.SetXML(Session["devInboxMessage"].ToString());

		// On postback each handler refreshes the list after its change, so only the first view
		// fills it here.
		if (!IsPostBack)
		{
			DisplayAttachments();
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
		this.cmdAttach.Click += new System.EventHandler(this.cmdAttach_Click);
		this.cmdRemove.Click += new System.EventHandler(this.cmdRemove_Click);
		this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
		this.Load += new System.EventHandler(this.Page_Load);
	}
	#endregion

	private void cmdAttach_Click(object sender, System.EventArgs e)
	{
		// Attach the selected file to the message

		Attachment at = new Attachment();

		if (txtFile.PostedFile != null)
		{
			// Prefixing "" turns a null FileName into "", so one test rejects both null and empty.
			if ("" + txtFile.PostedFile.FileName != "")
			{
				// FileName may carry a client path; FileInfo.Name keeps the last segment, e.g.
				// C:\docs\a.pdf becomes a.pdf.
				at.FileName = new FileInfo(txtFile.PostedFile.FileName).Name;
				at.LoadFromStream(txtFile.PostedFile.InputStream);
				at.ContentType = MimeInfo.GetMimeType(new System.IO.FileInfo(txtFile.PostedFile.FileName).Extension);
				msg.Attachments.Add(at);

				Session["devInboxMessage"] = msg.GetXML();
			}
		}

		DisplayAttachments();
	}

	private void DisplayAttachments()
	{
		lstAttachments.Items.Clear();

		string sFileName;

		foreach (Attachment att in msg.Attachments)
		{
			sFileName = new FileInfo(att.FileName).Name;
			lstAttachments.Items.Add(sFileName + " (" + utils.GetSizeText(att.FileSize) + ")");
		}
	}

	private void cmdRemove_Click(object sender, System.EventArgs e)
	{
		// Matches the position in msg.Attachments because DisplayAttachments adds one item per
		// attachment in order; -1 means nothing is selected.
		int iAtt = lstAttachments.SelectedIndex;

		if (iAtt >= 0)
		{
			msg.Attachments.RemoveAt(iAtt);
		}

		Session["devInboxMessage"] = msg.GetXML();

		DisplayAttachments();

	}

	private void cmdOK_Click(object sender, System.EventArgs e)
	{
		Session["devInboxMessage"] = msg.GetXML();
		// The reply value is passed through unchanged.
		Response.Redirect("compose.aspx?reply=" + Request["reply"]);
	}


}
