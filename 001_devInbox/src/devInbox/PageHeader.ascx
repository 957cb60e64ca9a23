<%@ Control Language="C#" AutoEventWireup="false" Inherits="devInbox.PageHeader" %>
<h2>devInbox - <%= PageTitle %></h2>
