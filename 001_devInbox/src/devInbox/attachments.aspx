<%@ Page Language="C#" AutoEventWireup="false" Inherits="devInbox.attachments" %>
<%@ Register TagPrefix="uc" TagName="PageHeader" Src="PageHeader.ascx" %>
<%@ Register TagPrefix="uc" TagName="PageFooter" Src="PageFooter.ascx" %>
<html><head><title>devInbox - Attachments</title></head><body>
<uc:PageHeader runat="server" PageTitle="Attachments" />
<form id="Form1" runat="server" enctype="multipart/form-data">
<asp:Label id="Label1" runat="server" Text="File:" /> <input type="file" id="txtFile" runat="server"> <asp:Button id="cmdAttach" runat="server" Text="Attach" /><br>
<asp:Label id="Label2" runat="server" Text="Attachments:" /><br>
<asp:ListBox id="lstAttachments" runat="server" Rows="6" /><br>
<asp:Button id="cmdRemove" runat="server" Text="Remove" /> <asp:Button id="cmdOK" runat="server" Text="OK" />
</form>
<uc:PageFooter runat="server" />
</body></html>
