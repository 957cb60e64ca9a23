<%@ Page Language="C#" AutoEventWireup="false" Inherits="devInbox.WebForm1" %>
<%@ Register TagPrefix="uc" TagName="PageHeader" Src="PageHeader.ascx" %>
<%@ Register TagPrefix="uc" TagName="PageFooter" Src="PageFooter.ascx" %>
<html><head><title>devInbox - Sign in</title></head><body>
<uc:PageHeader runat="server" PageTitle="Sign in" />
<form runat="server">
<asp:Label id="lblMsg" runat="server" ForeColor="Red" /><br>
<asp:Label id="Label1" runat="server" Text="POP3 server:" /> <asp:TextBox id="txtServer" runat="server" />
<asp:RequiredFieldValidator id="fv1" runat="server" ControlToValidate="txtServer" ErrorMessage="Please enter the server." /><br>
User: <asp:TextBox id="txtUsername" runat="server" />
<asp:RequiredFieldValidator id="fv2" runat="server" ControlToValidate="txtUsername" ErrorMessage="Please enter the user." /><br>
Password: <input type="password" name="txtpassword"><br>
<asp:Button id="cmdLogin" runat="server" Text="Sign in" />
</form>
<uc:PageFooter runat="server" />
</body></html>
