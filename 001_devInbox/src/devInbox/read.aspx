<%@ Page Language="C#" AutoEventWireup="false" Inherits="devInbox.read" %>
<%@ Register TagPrefix="uc" TagName="PageHeader" Src="PageHeader.ascx" %>
<%@ Register TagPrefix="uc" TagName="PageFooter" Src="PageFooter.ascx" %>
<html><head><title>devInbox - Read</title></head><body>
<uc:PageHeader runat="server" PageTitle="Read message" />
<form runat="server">
<asp:Button id="cmdInbox" runat="server" Text="Inbox" /> <asp:Button id="cmdReply" runat="server" Text="Reply" />
<asp:Button id="cmdForward" runat="server" Text="Forward" /> <asp:Button id="cmdDelete" runat="server" Text="Delete" />
<asp:Button id="cmdPrev" runat="server" Text="&lt; Previous" /> <asp:Button id="cmdNext" runat="server" Text="Next &gt;" />
<table>
<tr><td>From:</td><td><asp:Label id="lblSender" runat="server" /> (<asp:Label id="lblSenderEmail" runat="server" />)</td></tr>
<tr><td>Subject:</td><td><asp:Label id="lblSubject" runat="server" /></td></tr>
<tr><td>Date:</td><td><asp:Label id="lblDate" runat="server" /></td></tr>
<tr><td>Attachments:</td><td><asp:Label id="lblAttachments" runat="server" /></td></tr>
</table>
<hr><asp:Label id="lblBody" runat="server" />
</form>
<uc:PageFooter runat="server" />
</body></html>
