Imports Xunit

''' <summary>
''' Sharing the "server" collection gives this class the same running program as the other test
''' classes.
''' </summary>
<Collection("server")>
Public Class SignInTests

	<Fact>
	Public Sub VisitorWithoutCookieIsSentToSignIn()
		Dim visitor As New Browser()
		visitor.Open("default.aspx")
		Assert.EndsWith("/firstvisit.aspx", visitor.Url.AbsolutePath)
	End Sub

	<Fact>
	Public Sub EmptyOrZeroCookieIsSentToSignIn()
		' An empty cookie and a cookie of "0" must both count as not signed in.
		For Each cookie As String In New String() {"", "0"}
			Dim visitor As New Browser(cookie)
			visitor.Open("default.aspx")
			Assert.EndsWith("/firstvisit.aspx", visitor.Url.AbsolutePath)
		Next
	End Sub

	<Fact>
	Public Sub KnownAliasSignsInAndLandsOnProjectsList()
		Dim employee As New Browser()
		employee.SignUp()
		Assert.EndsWith("/projectslist.aspx", employee.Url.AbsolutePath)
		' The new employee's ID must come from the cookie and be above 1.
		Assert.True(CInt(employee.EmpID) > 1)
	End Sub

	<Fact>
	Public Sub UnknownOrEmptyAliasShowsError()
		' A random alias that was never added and an empty alias must get the same error.
		For Each emailAlias As String In New String() {Browser.NewName("nobody"), ""}
			Dim visitor As New Browser()
			visitor.Open("firstvisit.aspx")
			visitor.Submit("EmailAlias=" & emailAlias, "btnSubmit=Sign in")
			Assert.EndsWith("/firstvisit.aspx", visitor.Url.AbsolutePath)
			Assert.Contains("Error: Email alias not found in the database. Try again!", visitor.Page)
		Next
	End Sub

	<Fact>
	Public Sub OptionsShowTheSignedInEmployeeAndDefaults()
		Dim employee As New Browser()
		Dim emailAlias As String = employee.SignUp()
		employee.Open("Options.aspx")
		Assert.Contains("You are signed in as: <b>" & emailAlias & "</b>", employee.Page)
		Assert.Contains("<option value=""0"">Projects list", employee.Page)
		' With no saved options, no checkbox may be checked.
		Assert.DoesNotContain("checked", employee.Page)
	End Sub

	<Fact>
	Public Sub SavedOptionsAreShownAndFirstSaveInsertsLaterSavesUpdate()
		Dim employee As New Browser()
		employee.SignUp()
		employee.SaveOptions("InitialView=1", "ShowArchievedTasks=on", "TasksSortOn=tblTasks.DueDate", "TasksSortOnOrder=DESC")
		Assert.Contains("The options were successfully updated.", employee.Page)
		Assert.Contains("<option value=""1"" selected>Tasks list", employee.Page)
		' ShowArchievedTasks keeps the spelling that the form uses.
		Assert.Contains("name=""ShowArchievedTasks"" checked", employee.Page)
		Assert.Contains("<option value=""tblTasks.DueDate"" selected>", employee.Page)
		Assert.Contains("<option value=""DESC"" selected>", employee.Page)
		employee.Open("default.aspx")
		' InitialView 1 sends the start page to the tasks list.
		Assert.EndsWith("/taskslist.aspx", employee.Url.AbsolutePath)

		' Checkboxes that are not posted count as off, so this second save clears
		' ShowArchievedTasks too.
		employee.SaveOptions("InitialView=0")
		Assert.Contains("<option value=""1"">Tasks list", employee.Page)
		Assert.DoesNotContain("checked", employee.Page)
		employee.Open("default.aspx")
		Assert.EndsWith("/projectslist.aspx", employee.Url.AbsolutePath)

		' A second row for the employee would leave the start page no single InitialView to read.
		employee.SaveOptions("InitialView=1")
		employee.Open("default.aspx")
		Assert.EndsWith("/taskslist.aspx", employee.Url.AbsolutePath)
	End Sub
End Class
