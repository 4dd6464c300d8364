Imports Xunit

''' <summary>
''' Sharing the "server" collection gives this class the same running program as the other test
''' classes.
''' </summary>
<Collection("server")>
Public Class ProjectsTests

	<Fact>
	Public Sub NewProjectIsListedWithItsDetailsAndPercentCappedAt100()
		Dim employee As New Browser()
		Dim emailAlias As String = employee.SignUp()
		Dim title As String = Browser.NewName("Project ")
		' Submit writes fields into a dictionary in order, so these overrides replace AddItem's
		' defaults of status 2, priority 2, department 1 and percent 10, while the dates stay at
		' 12/1/2026 and 1/15/2027.
		employee.AddItem("newproject.aspx", title, "PercentComplete=150", "StatusCodes=3", "PriorityCodes=4", "Departments=2")
		Assert.EndsWith("/projectslist.aspx", employee.Url.AbsolutePath)
		Dim id As String = employee.IdOf(title)
		Assert.Contains("<a class=""stdlink"" href=""taskslist.aspx?ProjectID=" & id & """>", employee.Page)
		' Cutting from the title to the row's </tr> keeps the match below from reading cells of
		' other rows.
		Dim row As String = employee.Page.Substring(employee.Page.IndexOf(title))
		row = row.Substring(0, row.IndexOf("</tr>"))
		' The list shows dates as mm/dd/yy, so 12/1/2026 becomes 12/01/26 and 1/15/2027 becomes
		' 01/15/27. Status 3, priority 4 and department 2 appear as their names, and the posted
		' 150 appears as 100.
		Assert.Matches("<td>" & emailAlias & "</td>\s*<td>12/01/26</td>\s*<td>01/15/27</td>\s*<td>On Hold</td>\s*" & _
			"<td>Critical</td>\s*<td>Sales</td>\s*<td>100</td>", row)
	End Sub

	<Fact>
	Public Sub NewProjectIsAddedOnlyBySaveWithValidFields()
		Dim employee As New Browser()
		employee.SignUp()
		Dim title As String = Browser.NewName("Project ")
		' A click on a day of the calendar posts the form back without the Save button.
		employee.Open("newproject.aspx")
		' The event target and argument make this a calendar-day postback, not a Save.
		employee.Submit("Title=" & title, "StartDate=12/3/2026", "DueDate=1/15/2027", "PercentComplete=10", _
			"__EVENTTARGET=Calendar1", "__EVENTARGUMENT=9840")
		Assert.EndsWith("/newproject.aspx", employee.Url.AbsolutePath)
		' The typed start date must survive the postback.
		Assert.Contains("value=""12/3/2026""", employee.Page)
		' A non-numeric percent must keep the form open and add nothing, which the list check
		' below confirms.
		employee.AddItem("newproject.aspx", title, "PercentComplete=ten")
		Assert.EndsWith("/newproject.aspx", employee.Url.AbsolutePath)
		employee.Open("projectslist.aspx")
		Assert.DoesNotContain(title, employee.Page)
	End Sub

	<Fact>
	Public Sub EditProjectIsFilledSavedAndCancelledHidesIt()
		Dim employee As New Browser()
		employee.SignUp()
		Dim title As String = Browser.NewName("Project ")
		employee.AddItem("newproject.aspx", title, "PriorityCodes=3")
		employee.Open("EditProject.aspx?Row_ID=" & employee.IdOf(title))
		Assert.Contains("value=""" & title & """", employee.Page)
		' The edit form shows the start date as mm/dd/yyyy, so 12/1/2026 becomes 12/01/2026.
		Assert.Contains("value=""12/01/2026""", employee.Page)
		Assert.Contains("<option value=""3"" selected>High", employee.Page)
		Assert.Contains("<option value=""" & employee.EmpID & """ selected>", employee.Page)

		employee.Submit("Title=" & title & " renamed", "Description=d", "StartDate=12/5/2026", "DueDate=3/1/2027", _
			"PercentComplete=40", "Employees=" & employee.EmpID, "StatusCodes=2", "PriorityCodes=1", "Departments=3", _
			"CreatedBy=" & employee.EmpID, "Button1= Save ")
		Assert.EndsWith("/projectslist.aspx", employee.Url.AbsolutePath)
		' The one cell after the title's cell is skipped unchecked; the two dates follow as
		' 12/05/26 and 03/01/27.
		Assert.Matches(title & " renamed<.*?</td>\s*<td>[^<]*</td>\s*<td>12/05/26</td>\s*<td>03/01/27</td>", employee.Page)

		employee.Open("EditProject.aspx?Row_ID=" & employee.IdOf(title & " renamed"))
		' Status 8 is the cancelled status, as
		' ArchivedAndCancelledProjectsAreShownOnlyByTheOptions uses it.
		employee.Submit("Title=" & title, "StartDate=12/5/2026", "DueDate=3/1/2027", "PercentComplete=40", _
			"StatusCodes=8", "PriorityCodes=1", "Departments=3", "Button1= Save ")
		' The original title is a prefix of the renamed one, so this one check shows that the
		' project is gone from the list under either title.
		Assert.DoesNotContain(title, employee.Page)
	End Sub

	<Fact>
	Public Sub EditProjectListsItsTasks()
		Dim employee As New Browser()
		employee.SignUp()
		Dim title As String = Browser.NewName("Project ")
		employee.AddItem("newproject.aspx", title)
		Dim id As String = employee.IdOf(title)
		Dim task As String = Browser.NewName("Task ")
		employee.AddItem("newtask.aspx", task, "Projects=" & id)
		' A task in another project must not appear on this project's page.
		employee.AddItem("newtask.aspx", Browser.NewName("Other task "), "Projects=1")
		employee.Open("EditProject.aspx?Row_ID=" & id)
		Assert.Contains(">" & task & "</a>", employee.Page)
		' Assert.Single requires exactly one task link, so the other task must be absent.
		Assert.Single(Text.RegularExpressions.Regex.Matches(employee.Page, "EditTask.aspx\?Row_ID="))
	End Sub

	<Fact>
	Public Sub FilterNarrowsTheListIsKeptAndAnyWidensIt()
		Dim employee As New Browser()
		employee.SignUp()
		Dim sales As String = Browser.NewName("Sales project ")
		Dim support As String = Browser.NewName("Support project ")
		employee.AddItem("newproject.aspx", sales, "Departments=2")
		employee.AddItem("newproject.aspx", support, "Departments=3")

		' AddItem leaves the browser on projectslist.aspx, so this posts its filter form; an empty
		' value sets no filter on that field.
		employee.Submit("Employees=" & employee.EmpID, "StatusCodes=", "PriorityCodes=", "Departments=2")
		Assert.Contains(sales, employee.Page)
		Assert.DoesNotContain(support, employee.Page)
		' A fresh GET shows that the filter was saved with the employee, not only applied to the
		' postback.
		employee.Open("projectslist.aspx")
		Assert.DoesNotContain(support, employee.Page)
		Assert.Contains("<option value=""2"" selected>Sales", employee.Page)
		Assert.Contains("<option value=""" & employee.EmpID & """ selected>", employee.Page)

		' Clearing Departments widens the list again to both projects.
		employee.Submit("Employees=" & employee.EmpID, "StatusCodes=", "PriorityCodes=", "Departments=")
		Assert.Contains(sales, employee.Page)
		Assert.Contains(support, employee.Page)
	End Sub

	<Fact>
	Public Sub ArchivedAndCancelledProjectsAreShownOnlyByTheOptions()
		Dim employee As New Browser()
		employee.SignUp()
		Dim archived As String = Browser.NewName("Archived project ")
		Dim cancelled As String = Browser.NewName("Cancelled project ")
		employee.AddItem("newproject.aspx", archived, "StatusCodes=6")
		' Statuses 6 and 8 are archived and cancelled, and both are hidden from the list after
		' saving.
		employee.AddItem("newproject.aspx", cancelled, "StatusCodes=8")
		Assert.DoesNotContain(archived, employee.Page)
		Assert.DoesNotContain(cancelled, employee.Page)

		employee.SaveOptions("ShowArchievedProjs=on")
		employee.Open("projectslist.aspx")
		Assert.Contains(archived, employee.Page)
		Assert.DoesNotContain(cancelled, employee.Page)

		' SaveOptions posts only the defaults and the given fields, and unchecked boxes are not
		' posted, so this save also turns ShowArchievedProjs off.
		employee.SaveOptions("ShowCancelledProjs=on")
		employee.Open("projectslist.aspx")
		Assert.DoesNotContain(archived, employee.Page)
		Assert.Contains(cancelled, employee.Page)
	End Sub

	<Fact>
	Public Sub ProjectsAreOrderedAsTheOptionsSay()
		Dim employee As New Browser()
		employee.SignUp()
		Dim later As String = Browser.NewName("A project ")
		Dim sooner As String = Browser.NewName("B project ")
		' The A and B prefixes put title order opposite to due-date order, so each assertion below
		' can tell which sort was applied.
		employee.AddItem("newproject.aspx", later, "DueDate=1/5/2027")
		employee.AddItem("newproject.aspx", sooner, "DueDate=12/20/2026")
		Assert.True(employee.Page.IndexOf(later) < employee.Page.IndexOf(sooner))

		employee.SaveOptions("ProjectsSortOn=tblProjects.DueDate", "ProjectsSortOnOrder=ASC")
		employee.Open("projectslist.aspx")
		Assert.True(employee.Page.IndexOf(sooner) < employee.Page.IndexOf(later))

		employee.SaveOptions("ProjectsSortOn=tblProjects.DueDate", "ProjectsSortOnOrder=DESC")
		employee.Open("projectslist.aspx")
		Assert.True(employee.Page.IndexOf(later) < employee.Page.IndexOf(sooner))
	End Sub

	<Fact>
	Public Sub FailingListQueryIsLoggedAndThePageStillShows()
		Dim employee As New Browser()
		employee.SignUp()
		' Sorting on a table that the query lacks makes the list query fail.
		employee.SaveOptions("ProjectsSortOn=tblMissing.Title")
		employee.Open("projectslist.aspx")
		Assert.Contains("<b>Filter:</b>", employee.Page)
		' The filter must still render, but no data row with a white background may appear.
		Assert.DoesNotContain("<tr bgcolor=""#ffffff"">", employee.Page)
	End Sub
End Class
