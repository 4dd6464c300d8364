<%@ Page Language="vb" AutoEventWireup="false" Inherits="Projects.FirstVisit" %>
<html>
<head><title>Sign in</title></head>
<body>
<p><a href="projectslist.aspx">Projects</a> | <a href="taskslist.aspx">Tasks</a> | <a href="newproject.aspx">New project</a> | <a href="newtask.aspx">New task</a> | <a href="Options.aspx">Options</a> | <a href="WebFormAdmin.aspx?ID=1">Administration</a></p>
<h2>Sign in</h2>
<form id="frmSignIn" method="post" runat="server">
	<p>Email alias: <asp:TextBox id="EmailAlias" runat="server" />
	<asp:RequiredFieldValidator id="valEmailAlias" runat="server" ControlToValidate="EmailAlias" EnableClientScript="false" ErrorMessage="Enter your email alias." /></p>
	<p><asp:Button id="btnSubmit" runat="server" Text="Sign in" /></p>
	<p><asp:Label id="lblResults" runat="server" /></p>
</form>
</body>
</html>
