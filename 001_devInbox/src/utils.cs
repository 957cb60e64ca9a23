/*
 * Formats byte counts as kilobyte text and builds a version string for the mail library using
 * reflection.
 */
using System ;
using System.Reflection ;

public class utils
{
	public utils() { }

	public static string GetSizeText(long lSize)
	{
		string sRet = "";
		// Integer division truncates, and anything under 1024 bytes shows as 1, e.g. 2600 gives 2.
		lSize = lSize / 1024; if (lSize < 1) { lSize = 1; }

		// "#,#" adds group separators, e.g. 1234567 bytes gives 1205 and then "1,205".
		sRet = lSize.ToString("#,#");

		return sRet + " K";
	}

	public static string GetVersion()
	{
		Assembly assembly;
		object obj;
		string sRet = "";

		assembly = System.Reflection.Assembly.LoadWithPartialName("devBiz.Net.Mail");

		if(assembly != null)
		{
			obj = assembly.CreateInstance("devBiz.Net.Mail.POP3");
			Type t = obj.GetType();

			sRet = assembly.GetName().Version.Major + "." +
			assembly.GetName().Version.Minor + "." +
			assembly.GetName().Version.Build;
			// Appends the LicenseMode property of a new POP3 instance.
			sRet = sRet + "." + t.GetProperty("LicenseMode").GetValue(obj, null);
		}
		else
		{
			// "0.0" when the library cannot be loaded.
			sRet = "0.0";
		}

		return sRet;
	}
}
