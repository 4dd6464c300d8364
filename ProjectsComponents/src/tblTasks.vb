''' <summary>
''' Runs task SQLXML template files through a DBAcess instance and returns their XML text; insert
''' and update pass the caller's hashtable as template parameters unchanged.
''' </summary>
Public Class tblTasks
	Private DBAccObj As New DBAcess

	Public Function GetAllTasks() As String
		Return DBAccObj.ExecuteTemplateFile("GetAllTasks.xml")
	End Function

	Public Function GetTaskDetails(ByVal TaskRowID As String) As String
		Dim DataValues As New Hashtable
		' The row ID is passed on as the given string, not converted to a number.
		DataValues.Add("@TaskRowID", TaskRowID)
		Return DBAccObj.ExecuteTemplateFile("GetTaskDetails.xml", DataValues)
	End Function

	Public Function InsertTask(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("InsertTask.xml", DataValues)
	End Function

	Public Function UpdateTask(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("UpdateTask.xml", DataValues)
	End Function
End Class
