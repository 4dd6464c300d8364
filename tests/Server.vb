Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Starts the program with the start script on its own port, waits until it answers and stops it
''' afterwards.
''' </summary>
Public Class Server
	Implements IDisposable

	Public Shared ReadOnly Base As New Uri("http://127.0.0.1:8765/")
	Private ReadOnly Script As Process

	Public Sub New()
		Dim root As String = AppContext.BaseDirectory
		While Not File.Exists(Path.Combine(root, "start.sh"))
			root = Path.GetDirectoryName(root.TrimEnd("/"c))
		End While
		Dim info As New ProcessStartInfo("bash", Path.Combine(root, "start.sh"))
		info.Environment("PORT") = CStr(Base.Port)
		Script = Process.Start(info)
		Using client As New HttpClient()
			For attempt As Integer = 1 To 120
				Try
					If client.GetAsync(New Uri(Base, "firstvisit.aspx")).Result.IsSuccessStatusCode Then Return
				Catch ex As AggregateException
				End Try
				Threading.Thread.Sleep(500)
			Next
		End Using
		Dispose()
		Throw New TimeoutException("The program did not answer on " & Base.ToString())
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Process.Start("kill", "-TERM " & Script.Id).WaitForExit()
		Script.WaitForExit(20000)
	End Sub
End Class

<CollectionDefinition("server")>
Public Class ServerCollection
	Implements ICollectionFixture(Of Server)
End Class

''' <summary>
''' A visitor with cookies of its own: opens pages and posts their forms back as a browser does.
''' </summary>
Public Class Browser
	Private Shared ReadOnly Hidden As New Regex("<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
	Private ReadOnly Cookies As New CookieContainer()
	Private ReadOnly Client As HttpClient
	Public Page As String
	Public Url As Uri

	Public Sub New(Optional ByVal empID As String = Nothing)
		Dim handler As New HttpClientHandler()
		handler.CookieContainer = Cookies
		If empID IsNot Nothing Then Cookies.Add(Server.Base, New Cookie("ProjTrack_EmpID", empID))
		Client = New HttpClient(handler)
	End Sub

	Public ReadOnly Property EmpID As String
		Get
			Return Cookies.GetCookies(Server.Base)("ProjTrack_EmpID").Value
		End Get
	End Property

	Public Function Open(ByVal path As String) As String
		Return Receive(Client.GetAsync(New Uri(Server.Base, path)).Result)
	End Function

	' Posts the page's hidden fields and the given "name=value" fields back to the page.
	Public Function Submit(ParamArray fields() As String) As String
		Dim form As New Dictionary(Of String, String)
		For Each field As Match In Hidden.Matches(Page)
			form(field.Groups(1).Value) = WebUtility.HtmlDecode(field.Groups(2).Value)
		Next
		For Each field As String In fields
			form(field.Substring(0, field.IndexOf("="c))) = field.Substring(field.IndexOf("="c) + 1)
		Next
		Return Receive(Client.PostAsync(Url, New FormUrlEncodedContent(form)).Result)
	End Function

	Private Function Receive(ByVal response As HttpResponseMessage) As String
		Url = response.RequestMessage.RequestUri
		Page = response.Content.ReadAsStringAsync().Result
		Assert.True(response.IsSuccessStatusCode, Page)
		Return Page
	End Function

	' Adds an employee through the administration page and signs in as that employee.
	Public Function SignUp() As String
		Dim emailAlias As String = NewName("emp")
		Open("WebFormAdmin.aspx?ID=1")
		Submit("__EVENTTARGET=linkbtnAddNew")
		Submit("txtFirstName=Test", "txtLastName=User", "txtEmailAlias=" & emailAlias, "txtDeptCode=1", "btnAddSubmit= Add ")
		Open("firstvisit.aspx")
		Submit("EmailAlias=" & emailAlias, "btnSubmit=Sign in")
		Return emailAlias
	End Function

	Public Sub SaveOptions(ParamArray fields() As String)
		Open("Options.aspx")
		Submit(New String() {"InitialView=0", "ProjectsSortOn=tblProjects.Title", "ProjectsSortOnOrder=ASC", _
			"TasksSortOn=tblTasks.Title", "TasksSortOnOrder=ASC"}.Concat(fields).ToArray())
	End Sub

	' Fills in newproject.aspx or newtask.aspx (page) and saves it; fields override the defaults.
	Public Function AddItem(ByVal page As String, ByVal title As String, ParamArray fields() As String) As String
		Open(page)
		Return Submit(New String() {"Title=" & title, "Description=About " & title, "StartDate=12/1/2026", _
			"DueDate=1/15/2027", "PercentComplete=10", "Employees=" & EmpID, "StatusCodes=2", "PriorityCodes=2", _
			"Departments=1", "CreatedBy=" & EmpID, "Button1= Save "}.Concat(fields).ToArray())
	End Function

	' The Row_ID that the page's list links to the row titled title.
	Public Function IdOf(ByVal title As String) As String
		Return Regex.Match(Page, "Row_ID=(\d+)"">" & Regex.Escape(title) & "<").Groups(1).Value
	End Function

	Public Shared Function NewName(ByVal prefix As String) As String
		Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10)
	End Function
End Class
