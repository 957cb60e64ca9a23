/*
 * Shows one page of POP3 messages as an HTML table with priority and attachment icons, sender,
 * subject, date and size, plus delete checkboxes and previous/next links. Each request reads
 * credentials from session, connects, reads the page's messages and disconnects in a finally
 * block. Delete connects again, removes the checked messages, then redraws with a fresh POP3
 * object. Message numbers in links and checkboxes are 1-based (index + 1), while Inbox[i] takes
 * 0-based indexes.
 */
using System ;
using System.ComponentModel ;
using System.Drawing ;
using System.Web ;
using System.Web.SessionState ;
using System.Web.UI ;
using System.Web.UI.WebControls ;
using System.Web.UI.HtmlControls ;

using devBiz.Net.Mail ;

public class inbox : System.Web.UI.Page
{
	/// <summary>
	/// Shared by DisplayMessages and cmdDelete_Click; the delete handler replaces it after
	/// disconnecting so the redraw connects anew.
	/// </summary>
	POP3 Inbox = new POP3();
	MailMessage msg = new MailMessage();
	string sServer;
	string sUserName;
	string sPassword;
	protected System.Web.UI.WebControls.Button cmdRefresh;
	protected System.Web.UI.WebControls.Button cmdCompose;
	protected System.Web.UI.WebControls.Button cmdDelete;
	protected System.Web.UI.WebControls.Button cmdLogout;
	protected System.Web.UI.WebControls.Label lblSummary;
	protected System.Web.UI.WebControls.Label lblInbox;

	private void Page_Load(object sender, System.EventArgs e)
	{
		CheckLogin();
		DisplayMessages();
	}

	private void CheckLogin()
	{
		sServer = (string)Session["devInboxServer"];
		sUserName = (string)Session["devInboxUserName"];
		sPassword = (string)Session["devInboxPassword"];
		
		// Redirect ends the response, so DisplayMessages is not reached without a login.
		if (sUserName == null || sUserName == "") { Response.Redirect("login.aspx"); }
	}

	private void DisplayMessages()
	{
		// Connect to the mail server
		Inbox.Host = sServer;
		Inbox.Username = sUserName;
		Inbox.Password = sPassword;

		// On failure LastError is passed to login, which HTML-encodes it for display.
		if (!Inbox.Connect()) 
		{ 
			Inbox.Disconnect();
			Response.Redirect("login.aspx?msg=" + Inbox.LastError);
		}

		// A missing page value converts to 0, which the next line turns into page 1.
		int iPage = Convert.ToInt32(Request["page"]);
		int iPageSize = 10;

		if (iPage == 0) { iPage = 1; }
		// Remembered so other pages can link back to the same inbox page.
		Session["devInboxPage"] = iPage;

		Inbox.PageSize = iPageSize;
		// PageCount, PageStart and PageEnd are read only after these two are set.
		Inbox.Page = iPage;
		
		int iPages = Inbox.PageCount;
		int iPos;

		string sList = "<table cellspacing=\"0\" cellpadding=\"2\" rules=\"all\" bordercolor=\"#CC9966\" border=\"1\" id=\"dg\" style=\"background-color:White;border-color:#CC9966;border-width:1px;border-style:None;font-family:Verdana, Arial;font-size:X-Small;width:100%;border-collapse:collapse;\"><tr style=\"color:#000099;background-color:White;font-weight:bold;\"><td width=3%>&nbsp;</td><td width=2%>&nbsp;</td><td width=30%>Sender</td><td>Subject</td><td width=10%>Date</td><td width=5% nowrap>Size</td></tr>";
		string sMsgFrom;
		string sMsgSubject;
		string sDel;
		string sPriority;
		string sAttachments;
		string sDate;
		string sSize;
		string sPrevLink;
		string sNextLink;

		if (Inbox.NumberOfMessages > 0)
		{
			// PageStart and PageEnd are 0-based; if they are 10 and 19 this reads "Showing 11 to
			// 20".
			lblSummary.Text = "Total " + Inbox.NumberOfMessages + " messages. Showing " + (Inbox.PageStart + 1) + " to " + (Inbox.PageEnd + 1) + ".";
		}
		else
		{
			lblSummary.Text = "Your inbox is empty.";
		}

		try
		{
			// PageEnd is inclusive, hence <=.
			for (int i = Inbox.PageStart; i <= Inbox.PageEnd; i++)
			{
				msg = Inbox[i];

				// From
				sMsgFrom = "<a href=\"compose.aspx?new=true&amp;mailto=" + HttpUtility.HtmlEncode(HttpUtility.UrlEncode(msg.From.EMail)) + "\">" + HttpUtility.HtmlEncode((msg.From.Name == "") ? msg.From.EMail : msg.From.Name) + "</a>";

				// Subject
				sMsgSubject = "<a href=\"read.aspx?msgid=" + (i + 1) + "\">" + HttpUtility.HtmlEncode((msg.Subject.Length > 0) ? msg.Subject : "(no subject)") + "</a>";
			
				// Date
				sDate = msg.Date;
				// Cuts at a '+' time-zone offset; iPos - 1 also drops the space before it, e.g.
				// "... 10:00:00 +0100" becomes "... 10:00:00".
				iPos = sDate.IndexOf('+'); if (iPos > -1) { sDate = sDate.Substring(0, iPos - 1); }
				// Same cut at the first '-', applied to the already shortened text.
				iPos = sDate.IndexOf('-'); if (iPos > -1) { sDate = sDate.Substring(0, iPos - 1); }
				// If the shortened text will not parse, the raw header is shown instead.
				try { sDate = DateTime.Parse(sDate).ToShortDateString(); } catch { sDate = msg.Date; }
				sDate = HttpUtility.HtmlEncode(sDate);

				// Value is the 1-based message number that cmdDelete_Click reads back.
				sDel = "<input type=\"checkbox\" name=\"chkDel\" value=\"" + (i + 1) + "\">";

				if (msg.HasAttachments)
				{
					sAttachments = "<img src=images/attachment.gif width=8 height=12 align=absmiddle>";
				}
				else
				{
					sAttachments = "";
				}

				// Normal and any other priority show no icon.
				switch (msg.Priority)
				{
					case MessagePriority.High:
					{
						sPriority = "<img src=images/phigh.gif width=13 height=13 align=absmiddle>";
						break;
					}
					case MessagePriority.Low:
					{
						sPriority = "<img src=images/plow.gif width=11 height=14 align=absmiddle>";
						break;
					}
					default:
					{
						sPriority = "";
						break;
					}
				}

				sSize = utils.GetSizeText(msg.MessageSize);

				sList = sList + "<tr><td>" + sDel + sPriority + "</td><td>" + sAttachments + "</td><td>" +
					sMsgFrom + "</td><td>" + sMsgSubject + "</td><td align=right>" + sDate + "</td><td align=right nowrap>" + sSize + "</td></tr>";
			}
		}
		finally
		{
			// Runs even when reading a message throws, so the connection is always closed.
			Inbox.Disconnect();
		}

		// Previous is a link only after page 1, Next only before PageCount; otherwise plain text.
		if (iPage > 1)
		{
			sPrevLink = "<a href=inbox.aspx?page=" + (iPage - 1) + ">&lt; Previous " + iPageSize + "</a>";
		}
		else
		{
			sPrevLink = "&lt; Previous " + iPageSize;
		}

		if (iPage < iPages)
		{
			sNextLink = "<a href=inbox.aspx?page=" + (iPage + 1) + ">Next " + iPageSize + " &gt;</a>";
		}
		else
		{
			sNextLink = "Next " + iPageSize + " &gt;";
		}

		sList = sList + "<tr><td colspan=6 align=center style=\"background-color:#FFFFCC;\">" + sPrevLink + "&nbsp;&nbsp;" + sNextLink + "</td></tr>";

		sList = sList + "</table>";
		lblInbox.Text =  sList;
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
		this.cmdCompose.Click += new System.EventHandler(this.cmdCompose_Click);
		this.cmdDelete.Click += new System.EventHandler(this.cmdDelete_Click);
		this.cmdLogout.Click += new System.EventHandler(this.cmdLogout_Click);
		this.Load += new System.EventHandler(this.Page_Load);
	}
	#endregion

	private void cmdCompose_Click(object sender, System.EventArgs e)
	{
		MailMessage msg = new MailMessage();
		// A blank draft must be in session before compose, whose Page_Load reads it.
		Session["devInboxMessage"] = msg.GetXML();

		Response.Redirect("compose.aspx");
	}

	private void cmdDelete_Click(object sender, System.EventArgs e)
	{
		// Connect to the mail server
		Inbox.Host = sServer;
		Inbox.Username = sUserName;
		Inbox.Password = sPassword;
		if (!Inbox.Connect()) 
		{ 
			Inbox.Disconnect();
			Response.Redirect("login.aspx?msg=" + Inbox.LastError);
		}

		// Prefixing "" makes a missing value "" when no box is checked.
		if (("" + Request["chkDel"]) != "")
		{
			// Checked boxes sharing the name chkDel arrive as one comma-separated value, e.g.
			// "3,7" deletes messages 3 and 7.
			foreach (string s in Request["chkDel"].Split(','))
			{
				Inbox.DeleteMessage(Convert.ToInt32(s), true);
			}
		}

		Session["devInboxMessages"] = "";
		Inbox.Disconnect();

		// Create a new POP3 instance
		Inbox = new POP3();

		// Page_Load already drew the list before this handler ran; this redraw overwrites lblInbox
		// so deleted messages disappear.
		DisplayMessages();
	}

	private void cmdLogout_Click(object sender, System.EventArgs e)
	{
		// Session values stay set, so the login page refills server and username.
		Response.Redirect("login.aspx");
	}

}
