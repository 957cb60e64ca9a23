<%@ Control Language="C#" AutoEventWireup="false" Inherits="devInbox.PageFooter" %>
<hr><small>devInbox, mail component version <asp:Label id="lblVersion" runat="server" /></small>
