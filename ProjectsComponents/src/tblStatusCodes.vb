''' <summary>
''' Data access for status codes. GetAllStatusCodes is the list behind StatusCodesComboBox.
''' </summary>
Public Class tblStatusCodes

	''' <summary>
	''' All methods below share this object, and each call resets the command's type and text before
	''' running.
	''' </summary>
	Private DBAccObj As New DBAcess

	Public Function GetAllStatusCodes() As String
		' StatusCodesComboBox passes this result straight to ApplyXSL, so an Error element string
		' reaches the stylesheet instead of rows.
		Return DBAccObj.ExecuteTemplateFile("GetAllStatusCodes.xml")
	End Function

	Public Function GetSCDetailsByID(ByVal Row_ID As String) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@Row_ID", Row_ID)
		Return DBAccObj.ExecuteTemplateFile("GetSCDetailsByID.xml", DataValues)
	End Function

	Public Function Insert(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("InsertSC.xml", DataValues)
	End Function

	Public Function Update(ByVal DataValues As Hashtable) As String
		Return DBAccObj.ExecuteTemplateFile("UpdateSC.xml", DataValues)
	End Function

	Public Function Delete(ByVal Row_ID As Integer) As String
		Dim DataValues As New Hashtable
		DataValues.Add("@Row_ID", Row_ID)
		Return DBAccObj.ExecuteTemplateFile("DeleteStatusCode.xml", DataValues)
	End Function
End Class
