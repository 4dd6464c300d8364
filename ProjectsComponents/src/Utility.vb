Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.IO
Imports System.Web.HTTPUtility
''' <summary>
''' Helpers that turn XML strings into HTML with XSL stylesheets and build HTML select lists from
''' the lookup tables.
''' </summary>
Public Class Utility

	'converts a given XMLText to HTML text using passed in XSLFileName
	Public Function ApplyXSL(ByVal XMLText As String, _
						ByVal XSLFileName As String) As String

		' Any failure loading the stylesheet, reading the XML or transforming it is logged, not
		' thrown, and the function then returns Nothing.
		Try
			Dim XSLTransObj As New XslTransform()
			'Load XSL
			XSLTransObj.Load(XSLFileName)

			' XMLText must be a well-formed XML document, or parsing fails into the Catch below.
			Dim StringRdr As New StringReader(XMLText)
			Dim XPathDoc As New XPathDocument(StringRdr)
			Dim StringWr As New StringWriter()

			'Now, let's apply the stylesheet to the XML using 
			'the Transform method of the XslTransform class. 
			XSLTransObj.Transform(XPathDoc, Nothing, StringWr)

			Return StringWr.ToString

		Catch e As Exception
			ErrorHandler.Log(e.ToString)
		End Try

	End Function

	'converts a given XMLText to HTML text using passed in XSLFileName. Also passes 
	'in optional parameters to the XSL stylesheet file
	Public Function ApplyXSL(ByVal XMLText As String, _
						ByVal XSLFileName As String, _
						ByVal Params As Hashtable) As String
		' Same as the two-argument overload, except that each Hashtable entry is passed to the
		' stylesheet as a parameter.
		Try
			Dim XSLTransObj As New XslTransform()
			'Load XSL
			XSLTransObj.Load(XSLFileName)

			Dim StringRdr As New StringReader(XMLText)
			Dim XPathDoc As New XPathDocument(StringRdr)
			Dim StringWr As New StringWriter()

			' Create the XsltArgumentList.
			Dim xslArg As New XsltArgumentList()
			Dim ParamEnumerator As IDictionaryEnumerator = Params.GetEnumerator
			While ParamEnumerator.MoveNext()
				' Keys are stylesheet parameter names in the empty namespace, e.g. "selIndex"
				' fills an xsl:param of that name. Params must not be Nothing.
				xslArg.AddParam(ParamEnumerator.Key, "", ParamEnumerator.Value)
			End While

			'Now, let's apply the stylesheet to the XML using 
			'the Transform method of the XslTransform class. 
			XSLTransObj.Transform(XPathDoc, xslArg, StringWr)

			Return StringWr.ToString

		Catch e As Exception
			ErrorHandler.Log(e.ToString)
		End Try
	End Function


	'Evaluates the XPath expr against the source XML and returns the first node value
	Public Function EvalXPathExpr(ByVal XMLText As String, _
					ByVal XPathExpr As String) As String
		Try
			Dim StringRdr As New StringReader(XMLText)
			Dim XPathDoc As New XPathDocument(StringRdr)
			Dim XPathNav As XPathNavigator = XPathDoc.CreateNavigator
			Dim XPathNodeIter As XPathNodeIterator

			' If the expression yields a string, number or boolean rather than a node set, the
			' assignment throws and "" is returned.
			XPathNodeIter = XPathNav.Evaluate(XPathExpr)
			' A value comes back only when exactly one node matches. Zero or several matches both
			' give "".
			If XPathNodeIter.Count = 1 Then
				XPathNodeIter.MoveNext()
				Return XPathNodeIter.Current.Value
			Else
				Return ""
			End If
		Catch e As Exception
			' Only the message is logged here, not the full exception text as in ApplyXSL.
			ErrorHandler.Log(e.Message)
			Return ""
		End Try

	End Function

#Region " HTML Generator functions "

	'Get all status codes and apply XSL to build a dropdown list
	Public Function StatusCodesComboBox(ByVal SelIndex As String, _
					ByVal XSLFileName As String, Optional ByVal AddBlankItem As Boolean = False) As String
		Dim tblSCObj As New tblStatusCodes
		Dim params As New Hashtable
		params.Add("selIndex", SelIndex)
		' The id and name are fixed, so a form post reads the choice under "StatusCodes".
		StatusCodesComboBox = "<select id='StatusCodes' name='StatusCodes'>"
		' The blank option has an empty value, so choosing "--Any--" posts an empty string.
		If AddBlankItem Then StatusCodesComboBox += "<option value='' >--Any--</option>"

		' If ApplyXSL fails it returns Nothing, and adding Nothing leaves the string as it was, so
		' the list closes with no options from the table.
		StatusCodesComboBox += ApplyXSL(tblSCObj.GetAllStatusCodes, _
						XSLFileName, params)
		StatusCodesComboBox += "</select>"
	End Function


	'Get all departments and apply XSL to build a dropdown list
	Public Function DepartmentsComboBox(ByVal SelIndex As String, _
				ByVal XSLFileName As String, Optional ByVal AddBlankItem As Boolean = False) As String
		Dim tblDeptObj As New tblDepartments
		Dim params As New Hashtable
		params.Add("selIndex", SelIndex)
		DepartmentsComboBox = "<select id='Departments' name='Departments'>"
		If AddBlankItem Then DepartmentsComboBox += "<option value='' >--Any--</option>"
		DepartmentsComboBox += ApplyXSL(tblDeptObj.GetAllDepartments, _
						XSLFileName, params)
		DepartmentsComboBox += "</select>"
	End Function

	'Get all employees and apply XSL to build a dropdown list
	Public Function EmployeesComboBox(ByVal SelIndex As String, _
					ByVal XSLFileName As String, Optional ByVal AddBlankItem As Boolean = False, _
					Optional ByVal HTMLCtrlName As String = "Employees") As String
		Dim tblEmpObj As New tblEmployees
		Dim params As New Hashtable
		params.Add("selIndex", SelIndex)
		' HTMLCtrlName goes into the attribute as-is, so it must not contain a single quote. No id
		' is set on this list.
		EmployeesComboBox = "<select name='" + HTMLCtrlName + "'>"
		If AddBlankItem Then EmployeesComboBox += "<option value='' >--Any--</option>"
		EmployeesComboBox += ApplyXSL(tblEmpObj.GetAllEmployees, _
						XSLFileName, params)
		EmployeesComboBox += "</select>"
	End Function

	'Get all projects and apply XSL to build a dropdown list
	Public Function ProjectsComboBox(ByVal SelIndex As String, _
			ByVal XSLFileName As String, Optional ByVal AddBlankItem As Boolean = False, _
			Optional ByVal TruncateLimit As String = "30") As String

		Dim tblProjObj As New tblProjects
		Dim params As New Hashtable
		params.Add("selIndex", SelIndex)
		' TruncateLimit is passed as a string, e.g. "30", and the stylesheet decides how to use
		' it.
		params.Add("truncateLimit", TruncateLimit)
		ProjectsComboBox = "<select id='Projects' name='Projects'>"
		If AddBlankItem Then ProjectsComboBox += "<option value='' >--Any--</option>"
		ProjectsComboBox += ApplyXSL(tblProjObj.GetAllProjects, _
						XSLFileName, params)
		ProjectsComboBox += "</select>"
	End Function

	'Get all priority codes and apply XSL to build a dropdown list
	Public Function PrioritiesComboBox(ByVal SelIndex As String, _
					ByVal XSLFileName As String, Optional ByVal AddBlankItem As Boolean = False) As String
		Dim tblPCObj As New tblPriorityCodes
		Dim params As New Hashtable
		params.Add("selIndex", SelIndex)
		PrioritiesComboBox = "<select id='PriorityCodes' name='PriorityCodes'>"
		If AddBlankItem Then PrioritiesComboBox += "<option value='' >--Any--</option>"
		PrioritiesComboBox += ApplyXSL(tblPCObj.GetAllPriorityCodes, _
						XSLFileName, params)
		PrioritiesComboBox += "</select>"
	End Function

#End Region

End Class
