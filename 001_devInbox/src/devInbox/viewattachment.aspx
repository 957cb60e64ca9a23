<%@ Page Language="C#" AutoEventWireup="false" Inherits="devInbox.viewattachment" %>
<html><head><title>devInbox - Attachment</title></head><body>
<asp:Label id="lblBody" runat="server" />
</body></html>
