<%@ Page Language="vb" AutoEventWireup="false" Inherits="Projects.TasksList" %>
<html>
<head><title>Tasks</title>
<style>.tablehead td { background: #dde4ee; } a.stdlink { color: #003366; }</style>
</head>
<body>
<p><a href="projectslist.aspx">Projects</a> | <a href="taskslist.aspx">Tasks</a> | <a href="newproject.aspx">New project</a> | <a href="newtask.aspx">New task</a> | <a href="Options.aspx">Options</a> | <a href="WebFormAdmin.aspx?ID=1">Administration</a></p>
<h2>Tasks</h2>
<form id="frmTasksList" method="post" runat="server">
	<% BuildTasksList() %>
</form>
</body>
</html>
