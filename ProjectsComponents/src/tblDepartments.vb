''' <summary>
''' Data access for departments. GetAllDepartments is the list behind DepartmentsComboBox.
''' </summary>
Public Class tblDepartments

	''' <summary>
	''' Created along with this object. The DBAcess constructor reads configuration and rethrows
	''' after logging, so creating tblDepartments can throw.
	''' </summary>
	Private DBAccObj As New DBAcess

	Public Function GetAllDepartments() As String
		Return DBAccObj.ExecuteTemplateFile("GetAllDepartments.xml")
	End Function

	Public Function GetDeptByID(ByVal Row_ID As String) As String
		Dim DataValues As New Hashtable
		' The key, including its "@", must match the parameter name used in GetDeptByID.xml.
		DataValues.Add("@Row_ID", Row_ID)
		Return DBAccObj.ExecuteTemplateFile("GetDeptByID.xml", DataValues)
	End Function

	''' <summary>
	''' DataValues keys are used unchanged as the template's parameter names.
	''' </summary>
	Public Function Insert(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("InsertDept.xml", DataValues)
	End Function

	Public Function Update(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("UpdateDept.xml", DataValues)
	End Function

	Public Function Delete(ByVal Row_ID As Integer) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@Row_ID", Row_ID)
		Return DBAccObj.ExecuteTemplateFile("DeleteDepartment.xml", DataValues)
	End Function

End Class
