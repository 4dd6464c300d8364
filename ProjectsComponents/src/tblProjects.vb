''' <summary>
''' Data access for projects. GetAllProjects is the list behind ProjectsComboBox.
''' </summary>
Public Class tblProjects
	''' <summary>
	''' Constructing this DBAcess reads configuration and can throw, so creating tblProjects can
	''' throw too.
	''' </summary>
	Private DBAccObj As New DBAcess

	Public Function GetAllProjects() As String
		Return DBAccObj.ExecuteTemplateFile("GetAllProjects.xml")
	End Function

	Public Function GetProjectDetails(ByVal ProjectRowID As String) As String
		Dim DataValues As New Hashtable
		' GetProjectDetails and GetProjectTasks pass the same key, "@ProjectRowID", to different
		' templates.
		DataValues.Add("@ProjectRowID", ProjectRowID)
		Return DBAccObj.ExecuteTemplateFile("GetProjectDetails.xml", DataValues)
	End Function

	Public Function GetProjectTasks(ByVal ProjectRowID As String) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@ProjectRowID", ProjectRowID)
		Return DBAccObj.ExecuteTemplateFile("GetProjectTasks.xml", DataValues)
	End Function

	''' <summary>
	''' The caller's hashtable goes straight to DBAcess, so each key must already be a parameter
	''' name in InsertProject.xml.
	''' </summary>
	Public Function InsertProject(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("InsertProject.xml", DataValues)
	End Function

	Public Function UpdateProject(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("UpdateProject.xml", DataValues)
	End Function
End Class
