''' <summary>
''' Data access for priority codes. GetAllPriorityCodes is the list behind PrioritiesComboBox.
''' </summary>
Public Class tblPriorityCodes

	''' <summary>
	''' Every method here reuses this one DBAcess and its single command, whose parameters are
	''' cleared before each run that takes parameters.
	''' </summary>
	Private DBAccObj As New DBAcess

	Public Function GetAllPriorityCodes() As String
		' A database failure comes back as an Error element string rather than an exception, so
		' callers must check the XML.
		Return DBAccObj.ExecuteTemplateFile("GetAllPriorityCodes.xml")
	End Function

	Public Function GetPCDetailsByID(ByVal Row_ID As String) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@Row_ID", Row_ID)
		Return DBAccObj.ExecuteTemplateFile("GetPCDetailsByID.xml", DataValues)
	End Function

	Public Function Insert(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("InsertPC.xml", DataValues)
	End Function

	Public Function Update(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("UpdatePC.xml", DataValues)
	End Function

	''' <summary>
	''' Row_ID is an Integer here, unlike the String in GetPCDetailsByID.
	''' </summary>
	Public Function Delete(ByVal Row_ID As Integer) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@Row_ID", Row_ID)
		Return DBAccObj.ExecuteTemplateFile("DeletePriorityCode.xml", DataValues)
	End Function
End Class
