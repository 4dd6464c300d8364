''' <summary>
''' Maps each employee and employee-preference operation to a fixed SQLXML template file run by
''' DBAcess, and returns the XML text it produces. The insert and update methods pass the caller's
''' hashtable through as template parameters, while the lookups by ID or email alias build a
''' one-entry hashtable themselves. Creating this object fails whenever the DBAcess constructor
''' throws.
''' </summary>
Public Class tblEmployees

	Private DBAccObj As New DBAcess

	Public Function GetAllEmployees() As String
		Return DBAccObj.ExecuteTemplateFile("GetAllEmployees.xml")
	End Function

	Public Function GetAllEmployeesVerbose() As String
		Return DBAccObj.ExecuteTemplateFile("GetAllEmployeesVerbose.xml")
	End Function

	''' <summary>
	''' Hashtable keys are used as parameter names unchanged, so they must match the template's
	''' names, written with "@" as the other methods here do.
	''' </summary>
	Public Function Insert(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("InsertEmployee.xml", DataValues)
	End Function

	Public Function Update(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("UpdateEmployee.xml", DataValues)
	End Function

	Public Function Delete(ByVal Row_ID As Integer) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@Row_ID", Row_ID)
		Return DBAccObj.ExecuteTemplateFile("DeleteEmployee.xml", DataValues)
	End Function

	Public Function GetEmpDetailsByID(ByVal Row_ID As Integer) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@Row_ID", Row_ID)
		Return DBAccObj.ExecuteTemplateFile("GetEmpDetailsByID.xml", DataValues)
	End Function

	Public Function GetEmpDetailsByEmail(ByVal EmailAlias As String) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@EmailAlias", EmailAlias)
		Return DBAccObj.ExecuteTemplateFile("GetEmpDetailsByEmail.xml", DataValues)
	End Function

	Public Function GetEmpIdFromEmail(ByVal EmailAlias As String) As String
		Dim DataValues As New Hashtable
		Dim utility As New Utility
		DataValues.Add("@EmailAlias", EmailAlias)
		' Yields the Row_ID text only when exactly one such attribute is found; no match, several
		' matches or an error result gives an empty string.
		Return utility.EvalXPathExpr(DBAccObj.ExecuteTemplateFile("GetEmpIdFromEmail.xml", DataValues), _
												"//tblEmployees/@Row_ID")
	End Function

	'-------------------------Employee Preferences --------------------------

	Public Function GetEmpPrefs(ByVal EmpID As String) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@EmpID", EmpID)
		Return DBAccObj.ExecuteTemplateFile("GetEmpPrefs.xml", DataValues)
	End Function

	Public Function InsertEmpPref(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("InsertEmpPref.xml", DataValues)
	End Function

	Public Function UpdateEmpPref(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("UpdateEmpPref.xml", DataValues)
	End Function
End Class
