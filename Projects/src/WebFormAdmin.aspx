<%@ Page Language="vb" AutoEventWireup="false" Inherits="Projects.admin" %>
<html>
<head><title>Administration</title></head>
<body>
<p><a href="projectslist.aspx">Projects</a> | <a href="taskslist.aspx">Tasks</a> | <a href="newproject.aspx">New project</a> | <a href="newtask.aspx">New task</a> | <a href="Options.aspx">Options</a> | <a href="WebFormAdmin.aspx?ID=1">Administration</a></p>
<p><a href="WebFormAdmin.aspx?ID=1">Employees</a> | <a href="WebFormAdmin.aspx?ID=2">Departments</a> | <a href="WebFormAdmin.aspx?ID=3">Status codes</a> | <a href="WebFormAdmin.aspx?ID=4">Priority codes</a></p>
<form id="frmTblList" method="post" runat="server">
	<h2><asp:Label id="lblTableName" runat="server" /></h2>
	<asp:DataGrid id="TableListGrid" runat="server" DataKeyField="Row_ID" AutoGenerateColumns="true" CellPadding="3">
		<Columns>
			<asp:ButtonColumn CommandName="Select" Text="Edit" CausesValidation="false" />
			<asp:ButtonColumn CommandName="Delete" Text="Delete" CausesValidation="false" />
		</Columns>
	</asp:DataGrid>
	<p><asp:LinkButton id="linkbtnAddNew" runat="server" CausesValidation="false">Add new</asp:LinkButton></p>
	<p><asp:Label id="lblSubmitMessage" runat="server">Fill in the fields, then submit.</asp:Label></p>
	<table>
		<tr><td><asp:Label id="lblFN" runat="server">First name</asp:Label></td><td><asp:TextBox id="txtFirstName" runat="server" />
			<asp:RequiredFieldValidator id="ValFirstName" runat="server" ControlToValidate="txtFirstName" ErrorMessage="Enter the first name." /></td></tr>
		<tr><td><asp:Label id="lblLN" runat="server">Last name</asp:Label></td><td><asp:TextBox id="txtLastName" runat="server" /></td></tr>
		<tr><td><asp:Label id="lblEA" runat="server">Email alias</asp:Label></td><td><asp:TextBox id="txtEmailAlias" runat="server" />
			<asp:RequiredFieldValidator id="ValEmail" runat="server" ControlToValidate="txtEmailAlias" ErrorMessage="Enter the email alias." /></td></tr>
		<tr><td><asp:Label id="lblDC" runat="server">Department code</asp:Label></td><td><asp:TextBox id="txtDeptCode" runat="server" />
			<asp:RangeValidator id="ValDeptCode" runat="server" ControlToValidate="txtDeptCode" Type="Integer" MinimumValue="0" MaximumValue="2147483647" ErrorMessage="Enter a whole number." /></td></tr>
		<tr><td><asp:Label id="lblForSingleFieldTable" runat="server" /></td><td><asp:TextBox id="txtForSingleFieldTable" runat="server" />
			<asp:RequiredFieldValidator id="ValForSingleFieldTable" runat="server" ControlToValidate="txtForSingleFieldTable" ErrorMessage="Enter a value." /></td></tr>
	</table>
	<p><asp:Button id="btnAddSubmit" runat="server" Text=" Add " /> <asp:Button id="btnUpdateSubmit" runat="server" Text=" Update " /></p>
</form>
</body>
</html>
