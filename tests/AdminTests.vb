Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Sharing the "server" collection gives these tests the one Server fixture, so start.sh runs once
''' for all of them, and xUnit does not run tests of the same collection in parallel.
''' </summary>
<Collection("server")>
Public Class AdminTests

	' The postback target of the Edit (ctl00) or Delete (ctl01) link in the grid row that holds text.
	Private Shared Function GridTarget(ByVal page As String, ByVal text As String, ByVal button As String) As String
		' The match starts at the row's Edit reference, with the quote HTML-encoded as &#39;, and
		' Singleline lets it span lines. The (?!</tr>) guard keeps it inside that one row until a
		' cell whose whole text is text. For a row held in ctl03, the Delete button gives
		' "__EVENTTARGET=TableListGrid$ctl03$ctl01".
		Dim row As Match = Regex.Match(page, "TableListGrid\$(ctl\d+)\$ctl00&#39;((?!</tr>).)*>" & Regex.Escape(text) & "<", RegexOptions.Singleline)
		' Passing text as the message makes a failure name the row that was not found.
		Assert.True(row.Success, text)
		Return "__EVENTTARGET=TableListGrid$" & row.Groups(1).Value & "$" & button
	End Function

	<Fact>
	Public Sub EachTableListsItsOwnRows()
		Dim admin As New Browser()
		Dim emailAlias As String = admin.SignUp()
		' rows(i) is a value expected only in table i: the new employee's alias, then a
		' department, a status and a priority that the test expects the data to hold already.
		Dim rows As String() = {emailAlias, "Development", "Archived", "Critical"}
		Dim names As String() = {"Employees", "Departments", "Status Codes", "Priority Codes"}
		For table As Integer = 0 To 3
			' ID is table + 1, so IDs 1 to 4 select the tables in the order of names.
			admin.Open("WebFormAdmin.aspx?ID=" & (table + 1))
			Assert.Contains("<span id=""lblTableName"">" & names(table) & "</span>", admin.Page)
			For other As Integer = 0 To 3
				' Equal against table = other checks both sides: the table's own value must
				' appear, and the other three must be absent.
				Assert.Equal(table = other, admin.Page.Contains("<td>" & rows(other) & "</td>"))
			Next
		Next
	End Sub

	<Fact>
	Public Sub AddedRowsAreListed()
		Dim admin As New Browser()
		' Without an ID the page lists employees, and adds to them.
		Dim emailAlias As String = Browser.NewName("emp")
		admin.Open("WebFormAdmin.aspx")
		' Posting linkbtnAddNew as the event target brings up the add form, and Submit then sends
		' that form's hidden fields back with the typed ones.
		admin.Submit("__EVENTTARGET=linkbtnAddNew")
		admin.Submit("txtFirstName=Test", "txtLastName=User", "txtEmailAlias=" & emailAlias, "txtDeptCode=1", "btnAddSubmit= Add ")
		Assert.Contains("<td>" & emailAlias & "</td>", admin.Page)
		For table As Integer = 2 To 4
			Dim name As String = Browser.NewName("Row ")
			admin.Open("WebFormAdmin.aspx?ID=" & table)
			admin.Submit("__EVENTTARGET=linkbtnAddNew")
			' Tables 2 to 4 each take a single text field, so their add form must show
			' txtForSingleFieldTable and none of the employee fields.
			Assert.Contains("id=""txtForSingleFieldTable""", admin.Page)
			Assert.DoesNotContain("id=""txtFirstName""", admin.Page)
			admin.Submit("txtForSingleFieldTable=" & name, "btnAddSubmit= Add ")
			Assert.Contains("<td>" & name & "</td>", admin.Page)
		Next
	End Sub

	<Fact>
	Public Sub EditFillsTheFieldsAndUpdatesOnlyThatRow()
		Dim admin As New Browser()
		Dim first As String = admin.SignUp()
		' A separate Browser has its own cookies, so the second sign-up adds an untouched row
		' without changing who admin is signed in as.
		Dim second As String = New Browser().SignUp()
		admin.Open("WebFormAdmin.aspx?ID=1")
		' ctl00 is the row's Edit link.
		admin.Submit(GridTarget(admin.Page, first, "ctl00"))
		Assert.Contains("value=""" & first & """ name=""txtEmailAlias""", admin.Page)
		Assert.Contains("value=""Test"" name=""txtFirstName""", admin.Page)
		Assert.Contains("id=""btnUpdateSubmit""", admin.Page)
		Assert.DoesNotContain("id=""btnAddSubmit""", admin.Page)

		admin.Submit("txtFirstName=Changed", "txtLastName=Name", "txtEmailAlias=" & first & "x", "txtDeptCode=3", "btnUpdateSubmit= Update ")
		' The whole edited row is matched cell by cell: first name, last name, the alias with "x"
		' added, then department 3.
		Assert.Contains("<td>Changed</td><td>Name</td><td>" & first & "x</td><td>3</td>", admin.Page)
		' The other employee keeps the Test, User and department 1 values that SignUp gave it,
		' which shows that the update touched only one row.
		Assert.Contains("<td>Test</td><td>User</td><td>" & second & "</td><td>1</td>", admin.Page)
		Assert.DoesNotContain("<td>" & first & "</td>", admin.Page)

		admin.Open("WebFormAdmin.aspx?ID=3")
		admin.Submit(GridTarget(admin.Page, "Deferred", "ctl00"))
		' The single-field edit form is filled from the chosen status row and limits the field to
		' 50 characters.
		Assert.Contains("value=""Deferred"" maxlength=""50"" name=""txtForSingleFieldTable""", admin.Page)
	End Sub

	<Fact>
	Public Sub DeleteRemovesTheRow()
		Dim admin As New Browser()
		Dim name As String = Browser.NewName("Department ")
		admin.Open("WebFormAdmin.aspx?ID=2")
		admin.Submit("__EVENTTARGET=linkbtnAddNew")
		admin.Submit("txtForSingleFieldTable=" & name, "btnAddSubmit= Add ")
		' ctl01 is the Delete link of the department this test just added, so no shared row is
		' removed.
		admin.Submit(GridTarget(admin.Page, name, "ctl01"))
		Assert.DoesNotContain(name, admin.Page)
		Assert.Contains("<td>Development</td>", admin.Page)
		' A fresh GET checks that the deletion was stored and not only left off the postback page.
		admin.Open("WebFormAdmin.aspx?ID=2")
		Assert.DoesNotContain(name, admin.Page)
	End Sub
End Class
