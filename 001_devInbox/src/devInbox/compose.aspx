<%@ Page Language="C#" AutoEventWireup="false" Inherits="devInbox.compose" %>
<%@ Register TagPrefix="uc" TagName="PageHeader" Src="PageHeader.ascx" %>
<%@ Register TagPrefix="uc" TagName="PageFooter" Src="PageFooter.ascx" %>
<html><head><title>devInbox - Compose</title></head><body>
<uc:PageHeader runat="server" PageTitle="Compose" />
<form runat="server">
<asp:Label id="lblMsg" runat="server" ForeColor="Red" /><br>
<input type="submit" id="cmdSend" runat="server" value="Send"> <input type="submit" id="cmdAttachments" runat="server" value="Attachments"><br>
To: <asp:TextBox id="txtTo" runat="server" /><br>
From name: <asp:TextBox id="txtFromName" runat="server" /> address: <asp:TextBox id="txtFromEmail" runat="server" /><br>
Subject: <asp:TextBox id="txtSubject" runat="server" /><br>
Attachments: <asp:Label id="lblAttachments" runat="server" />
<textarea id="Content" runat="server" rows="15" cols="80"></textarea><br>
<input type="submit" id="cmdSend1" runat="server" value="Send">
</form>
<uc:PageFooter runat="server" />
</body></html>
