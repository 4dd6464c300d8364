<%@ Page Language="vb" AutoEventWireup="false" Inherits="Projects.Options" %>
<html>
<head><title>Options</title></head>
<body>
<p><a href="projectslist.aspx">Projects</a> | <a href="taskslist.aspx">Tasks</a> | <a href="newproject.aspx">New project</a> | <a href="newtask.aspx">New task</a> | <a href="Options.aspx">Options</a> | <a href="WebFormAdmin.aspx?ID=1">Administration</a></p>
<h2>Options</h2>
<form id="frmOptions" method="post" runat="server">
	<% ShowOptions() %>
	<p><asp:Label id="lblSaveResults" runat="server" /></p>
</form>
</body>
</html>
