Imports Xunit

''' <summary>
''' Sharing the "server" collection gives this class the same running program as the other test
''' classes.
''' </summary>
<Collection("server")>
Public Class TasksTests

	' Adds a project and returns its Row_ID.
	Private Shared Function AddProject(ByVal employee As Browser, ByVal title As String) As String
		' AddItem ends on the projects list, where IdOf finds the link to the new project.
		employee.AddItem("newproject.aspx", title)
		Return employee.IdOf(title)
	End Function

	<Fact>
	Public Sub NewTaskIsListedWithItsProject()
		Dim employee As New Browser()
		Dim emailAlias As String = employee.SignUp()
		Dim project As String = Browser.NewName("Project ")
		Dim projectID As String = AddProject(employee, project)
		Dim task As String = Browser.NewName("Task ")
		employee.AddItem("newtask.aspx", task, "Projects=" & projectID, "StatusCodes=1", "PriorityCodes=3", "Departments=3")
		Assert.EndsWith("/taskslist.aspx", employee.Url.AbsolutePath)
		' Status 1, priority 3 and department 3 must appear as Not Started, High and Support, the
		' project as its title, and the default 10 percent as 10.
		Assert.Matches(task & "</a>\s*</td>\s*<td>" & emailAlias & "</td>\s*<td>12/01/26</td>\s*<td>01/15/27</td>\s*" & _
			"<td>Not Started</td>\s*<td>High</td>\s*<td>" & project & "</td>\s*<td>Support</td>\s*<td>10</td>", employee.Page)
	End Sub

	<Fact>
	Public Sub NewTaskWithInvalidPercentIsNotAdded()
		Dim employee As New Browser()
		employee.SignUp()
		Dim task As String = Browser.NewName("Task ")
		employee.AddItem("newtask.aspx", task, "PercentComplete=ten")
		Assert.EndsWith("/newtask.aspx", employee.Url.AbsolutePath)
		employee.Open("taskslist.aspx")
		Assert.DoesNotContain(task, employee.Page)
	End Sub

	<Fact>
	Public Sub EditTaskIsFilledAndMovesToAnotherProject()
		Dim employee As New Browser()
		employee.SignUp()
		Dim firstID As String = AddProject(employee, Browser.NewName("Project "))
		Dim second As String = Browser.NewName("Project ")
		Dim secondID As String = AddProject(employee, second)
		Dim task As String = Browser.NewName("Task ")
		employee.AddItem("newtask.aspx", task, "Projects=" & firstID, "PriorityCodes=4")
		employee.Open("EditTask.aspx?Row_ID=" & employee.IdOf(task))
		Assert.Contains("value=""" & task & """", employee.Page)
		' The edit form shows the due date 1/15/2027 as 01/15/2027.
		Assert.Contains("value=""01/15/2027""", employee.Page)
		Assert.Contains("<option value=""4"" selected>Critical", employee.Page)
		' The task's current project is the one selected in the drop-down.
		Assert.Contains("<option value=""" & firstID & """ selected>", employee.Page)

		employee.Submit("Title=" & task & " moved", "Description=d", "StartDate=12/5/2026", "DueDate=2/1/2027", _
			"PercentComplete=100", "Employees=" & employee.EmpID, "StatusCodes=5", "PriorityCodes=1", "Departments=1", _
			"CreatedBy=" & employee.EmpID, "Projects=" & secondID, "Button1= Save ")
		Assert.EndsWith("/taskslist.aspx", employee.Url.AbsolutePath)
		' (?s) lets .*? cross lines, and {5} skips five cells after the title so that the next
		' cell is priority 1, shown as Low, followed by the new project's title.
		Assert.Matches("(?s)" & task & " moved</a>(.*?<td>){5}Low</td>\s*<td>" & second & "</td>", employee.Page)
	End Sub

	<Fact>
	Public Sub ProjectIDListsOnlyThatProjectsTasks()
		Dim employee As New Browser()
		employee.SignUp()
		Dim projectID As String = AddProject(employee, Browser.NewName("Project "))
		Dim mine As String = Browser.NewName("Task ")
		Dim other As String = Browser.NewName("Task ")
		employee.AddItem("newtask.aspx", mine, "Projects=" & projectID)
		' The other task goes to project 1, so the full list shows it until ProjectID narrows the
		' list.
		employee.AddItem("newtask.aspx", other, "Projects=1")
		Assert.Contains(other, employee.Page)
		employee.Open("taskslist.aspx?ProjectID=" & projectID)
		Assert.Contains(mine, employee.Page)
		Assert.DoesNotContain(other, employee.Page)
		Assert.Contains("<option value=""" & projectID & """ selected>", employee.Page)
	End Sub

	<Fact>
	Public Sub SavedFilterNarrowsTheListAndIsKept()
		Dim employee As New Browser()
		employee.SignUp()
		Dim projectID As String = AddProject(employee, Browser.NewName("Project "))
		Dim high As String = Browser.NewName("Task ")
		Dim low As String = Browser.NewName("Task ")
		employee.AddItem("newtask.aspx", high, "Projects=" & projectID, "PriorityCodes=3")
		employee.AddItem("newtask.aspx", low, "Projects=" & projectID, "PriorityCodes=1")

		' This posts the tasks list's filter form, which AddItem left open, with an empty value
		' meaning any.
		employee.Submit("Projects=" & projectID, "Employees=", "StatusCodes=", "PriorityCodes=3", "Departments=")
		' The fresh GET must still apply the saved filter and show its choices as selected.
		employee.Open("taskslist.aspx")
		Assert.Contains(high, employee.Page)
		Assert.DoesNotContain(low, employee.Page)
		Assert.Contains("<option value=""" & projectID & """ selected>", employee.Page)
		Assert.Contains("<option value=""3"" selected>High", employee.Page)
	End Sub

	<Fact>
	Public Sub ArchivedAndCancelledTasksAreShownOnlyByTheOptions()
		Dim employee As New Browser()
		employee.SignUp()
		Dim archived As String = Browser.NewName("Archived task ")
		Dim cancelled As String = Browser.NewName("Cancelled task ")
		employee.AddItem("newtask.aspx", archived, "Projects=1", "StatusCodes=6")
		employee.AddItem("newtask.aspx", cancelled, "Projects=1", "StatusCodes=8")
		Assert.DoesNotContain(archived, employee.Page)
		Assert.DoesNotContain(cancelled, employee.Page)

		' Both options must be saved in one call, because every SaveOptions call resets any box it
		' does not post.
		employee.SaveOptions("ShowArchievedTasks=on", "ShowCancelledTasks=on")
		employee.Open("taskslist.aspx")
		Assert.Contains(archived, employee.Page)
		Assert.Contains(cancelled, employee.Page)
	End Sub

	<Fact>
	Public Sub LongProjectTitlesAreCutInTheDropDown()
		Dim employee As New Browser()
		employee.SignUp()
		Dim title As String = Browser.NewName("Long project ")
		Dim projectID As String = AddProject(employee, title)
		employee.Open("taskslist.aspx")
		' The title is "Long project " plus 10 characters, 23 in all; the tasks list filter shows
		' only its first 10, "Long proje", followed by "...".
		Assert.Contains("<option value=""" & projectID & """>" & title.Substring(0, 10) & "...</option>", employee.Page)
		employee.Open("newtask.aspx")
		' The new-task form lists the same project under its full title.
		Assert.Contains("<option value=""" & projectID & """>" & title & "</option>", employee.Page)
	End Sub
End Class
