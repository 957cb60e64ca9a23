<%@ Page Language="C#" AutoEventWireup="false" Inherits="devInbox.inbox" %>
<%@ Register TagPrefix="uc" TagName="PageHeader" Src="PageHeader.ascx" %>
<%@ Register TagPrefix="uc" TagName="PageFooter" Src="PageFooter.ascx" %>
<html><head><title>devInbox - Inbox</title></head><body>
<uc:PageHeader runat="server" PageTitle="Inbox" />
<form runat="server">
<asp:Button id="cmdCompose" runat="server" Text="Compose" /> <asp:Button id="cmdDelete" runat="server" Text="Delete" />
<asp:Button id="cmdRefresh" runat="server" Text="Refresh" /> <asp:Button id="cmdLogout" runat="server" Text="Logout" /><br>
<asp:Label id="lblSummary" runat="server" /><br>
<asp:Label id="lblInbox" runat="server" />
</form>
<uc:PageFooter runat="server" />
</body></html>
