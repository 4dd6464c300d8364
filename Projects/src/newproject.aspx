<%@ Page Language="vb" AutoEventWireup="false" Inherits="Projects.newproject" %>
<html>
<head><title>New project</title>
<style>.tablehead td { background: #dde4ee; } a.stdlink { color: #003366; }</style>
</head>
<body>
<p><a href="projectslist.aspx">Projects</a> | <a href="taskslist.aspx">Tasks</a> | <a href="newproject.aspx">New project</a> | <a href="newtask.aspx">New task</a> | <a href="Options.aspx">Options</a> | <a href="WebFormAdmin.aspx?ID=1">Administration</a></p>
<h2>New project</h2>
<form id="frmNewProject" method="post" runat="server">
	<table>
		<tr><td>Title</td><td><asp:TextBox id="Title" runat="server" Columns="60" />
			<asp:RequiredFieldValidator id="valTitle" runat="server" ControlToValidate="Title" ErrorMessage="Enter a title." /></td></tr>
		<tr><td>Description</td><td><asp:TextBox id="Description" runat="server" TextMode="MultiLine" Columns="60" Rows="4" /></td></tr>
		<tr><td>Owner</td><td><% EmployeesComboBox() %></td></tr>
		<tr><td>Start date</td><td><asp:TextBox id="StartDate" runat="server" />
			<asp:RequiredFieldValidator id="val2StartDate" runat="server" ControlToValidate="StartDate" ErrorMessage="Enter a start date." />
			<asp:RegularExpressionValidator id="valStartDate" runat="server" ControlToValidate="StartDate" ValidationExpression="\d{1,2}/\d{1,2}/\d{4}" ErrorMessage="Use m/d/yyyy." /></td></tr>
		<tr><td>Due date</td><td><asp:TextBox id="DueDate" runat="server" />
			<asp:RequiredFieldValidator id="val2DueDate" runat="server" ControlToValidate="DueDate" ErrorMessage="Enter a due date." />
			<asp:RegularExpressionValidator id="valDueDate" runat="server" ControlToValidate="DueDate" ValidationExpression="\d{1,2}/\d{1,2}/\d{4}" ErrorMessage="Use m/d/yyyy." /></td></tr>
		<tr><td></td><td><asp:Calendar id="Calendar1" runat="server" /></td></tr>
		<tr><td>% Complete</td><td><asp:TextBox id="PercentComplete" runat="server" Columns="4" />
			<asp:RequiredFieldValidator id="val2PercentComplete" runat="server" ControlToValidate="PercentComplete" ErrorMessage="Enter the percent complete." />
			<asp:RegularExpressionValidator id="valPercentComplete" runat="server" ControlToValidate="PercentComplete" ValidationExpression="\d+" ErrorMessage="Use a whole number." /></td></tr>
		<tr><td>Status</td><td><% StatusComboBox() %></td></tr>
		<tr><td>Priority</td><td><% PriorityComboBox() %></td></tr>
		<tr><td>Department</td><td><% DeptComboBox() %></td></tr>
		<tr><td>Created by</td><td><% EmployeesComboBox("CreatedBy") %></td></tr>
		<tr><td></td><td><asp:Button id="Button1" runat="server" Text=" Save " /></td></tr>
	</table>
</form>
</body>
</html>
