using System ;
using System.ComponentModel ;
using System.Web ;
using System.Web.UI.WebControls ;
using System.Web.UI.HtmlControls ;

public abstract class PageFooter : System.Web.UI.UserControl
{
	protected System.Web.UI.WebControls.Label lblVersion;

	private void Page_Load(object sender, System.EventArgs e)
	{
		if (Session["devMail.Net Version"] == null) { Session["devMail.Net Version"] = utils.GetVersion(); }
		lblVersion.Text = (string)Session["devMail.Net Version"];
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
		this.Load += new System.EventHandler(this.Page_Load);
	}
	#endregion

}
