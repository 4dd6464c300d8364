<%@ Page Language="vb" AutoEventWireup="false" Inherits="Projects.ProjectsList" %>
<html>
<head><title>Projects</title>
<style>.tablehead td { background: #dde4ee; } a.stdlink { color: #003366; }</style>
</head>
<body>
<p><a href="projectslist.aspx">Projects</a> | <a href="taskslist.aspx">Tasks</a> | <a href="newproject.aspx">New project</a> | <a href="newtask.aspx">New task</a> | <a href="Options.aspx">Options</a> | <a href="WebFormAdmin.aspx?ID=1">Administration</a></p>
<h2>Projects</h2>
<form id="frmProjectsList" method="post" runat="server">
	<% BuildProjectsList() %>
</form>
</body>
</html>
