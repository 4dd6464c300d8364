Imports Microsoft.Data.SqlXml
Imports System.Configuration
Imports System.IO
Imports System.Xml
''' <summary>
''' Runs SQLXML templates against SQL Server and returns the result as an XML string.
''' </summary>
Public Class DBAcess

	Private SQLDBConnStr As String
	Private TemplatesDir As String
	''' <summary>
	''' This one command object is reused for every call, which is why CommandType and CommandText
	''' are set again before each run.
	''' </summary>
	Private SqlXmlCmdObj As SqlXmlCommand

	Public Sub New()
		Try
			' Missing or bad configuration is logged here, then thrown, so the caller sees the cause.
			SQLDBConnStr = ConfigurationSettings.AppSettings("DBConnStr")
			TemplatesDir = ConfigurationSettings.AppSettings("SQLXMLTemplatesDir")
			SqlXmlCmdObj = New SqlXmlCommand(SQLDBConnStr)
		Catch ex As Exception
			ErrorHandler.Log(ex.ToString)
			Throw
		End Try
	End Sub

	'Execute's the given XML template Text against the dbs and returns the XML
	Public Function ExecuteTemplate(ByVal TemplateText As String) As String

		SqlXmlCmdObj.CommandType = SqlXmlCommandType.Template
		SqlXmlCmdObj.CommandText = TemplateText

		Return RunTemplate()
	End Function

	'Execute's the given XML template file against the dbs and returns the XML
	Public Function ExecuteTemplateFile(ByVal TemplateFile As String) As String
		SqlXmlCmdObj.CommandType = SqlXmlCommandType.TemplateFile
		' Plain concatenation, so SQLXMLTemplatesDir must end with a path separator, e.g.
		' "C:\Templates\" + "GetAllTasks.xml".
		SqlXmlCmdObj.CommandText = TemplatesDir + TemplateFile
		Return RunTemplate()
	End Function

	'Execute's the given XML template file and hashtable of params against the dbs and returns the XML
	Public Function ExecuteTemplateFile(ByVal TemplateFile As String, ByVal Params As Hashtable) As String

		SqlXmlCmdObj.CommandType = SqlXmlCommandType.TemplateFile
		SqlXmlCmdObj.CommandText = TemplatesDir + TemplateFile
		'Add parameters
		AddParameters(Params)
		Return RunTemplate()
	End Function

	'Execute's the given XML template and hashtable of params against the dbs and returns the XML
	Public Function ExecuteTemplate(ByVal TemplateText As String, ByVal Params As Hashtable) As String
		SqlXmlCmdObj.CommandType = SqlXmlCommandType.Template
		SqlXmlCmdObj.CommandText = TemplateText
		'Add parameters
		AddParameters(Params)
		Return RunTemplate()
	End Function

	Private Sub AddParameters(ByVal Params As Hashtable)
		Dim ParamEnumerator As IDictionaryEnumerator = Params.GetEnumerator
		Dim objSqlParam As SqlXmlParameter

		' The command is reused, so the parameters of an earlier call are dropped first.
		SqlXmlCmdObj.ClearParameters()
		While ParamEnumerator.MoveNext()
			objSqlParam = SqlXmlCmdObj.CreateParameter()
			' Each Hashtable key becomes the parameter name, e.g. "@Row_ID", and must match the
			' name used in the template.
			objSqlParam.Name = ParamEnumerator.Key
			objSqlParam.Value = ParamEnumerator.Value
		End While
	End Sub

	Private Function RunTemplate() As String
		Try
			Dim QueryStream As Stream = SqlXmlCmdObj.ExecuteStream

			Dim retXML As String
			Using ReaderObj As New StreamReader(QueryStream)
				retXML = ReaderObj.ReadToEnd()
			End Using

			'Log any SQL system errors or warnings. We have to wrap this 
			'in a try/catch, since there's no guarantee that we'll have
			'well-formed XML :)

			Try
				' SQL errors come back inside the XML as MSSQLError processing instructions. They
				' are only logged, and the XML is returned unchanged either way.
				Dim StringRdr As New StringReader(retXML)
				Dim XmlTextRdr As New XmlTextReader(StringRdr)
				While XmlTextRdr.Read()
					If XmlTextRdr.NodeType = XmlNodeType.ProcessingInstruction Then
						If XmlTextRdr.Name = "MSSQLError" Then
							ErrorHandler.Log(XmlTextRdr.Value)
						End If
					End If
				End While
			Catch
			End Try

			Return retXML
		Catch ex As Exception
			ErrorHandler.Log(ex.ToString)
			' On failure the caller gets an Error element holding the exception text instead of an
			' exception.
			Return "<Error>" & ex.ToString & "</Error>"
		End Try
	End Function

End Class
