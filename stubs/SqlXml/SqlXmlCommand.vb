' Stand-in for Microsoft.Data.SqlXml (SQLXML), which can't be had here: it runs SQLXML templates
' (sql:header, sql:query with FOR XML RAW or AUTO) and updategrams on SQLite through Mono.Data.Sqlite,
' with only the members that DBAcess calls. T-SQL's CONVERT(varchar(n), value, style) is provided as
' SQLite functions for the styles the pages use.
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Mono.Data.Sqlite

Public Enum SqlXmlCommandType
	Template
	TemplateFile
End Enum

Public Class SqlXmlParameter
	Public Name As String
	Public Value As Object
End Class

Public Class SqlXmlCommand
	Private Const SqlNs As String = "urn:schemas-microsoft-com:xml-sql"
	Private Const UpdgNs As String = "urn:schemas-microsoft-com:xml-updategram"

	Private ReadOnly ConnectionString As String
	Private ReadOnly Parameters As New List(Of SqlXmlParameter)
	Public CommandType As SqlXmlCommandType
	Public CommandText As String

	Shared Sub New()
		SqliteFunction.RegisterFunction(GetType(VarcharFunction))
		SqliteFunction.RegisterFunction(GetType(ConvertFunction))
	End Sub

	' The Data Source, like a template file, resolves against the application's folder.
	Public Sub New(ByVal connectionString As String)
		Dim builder As New DbConnectionStringBuilder()
		builder.ConnectionString = connectionString
		builder("Data Source") = AppPath(CStr(builder("Data Source")))
		Me.ConnectionString = builder.ConnectionString
	End Sub

	Public Function CreateParameter() As SqlXmlParameter
		CreateParameter = New SqlXmlParameter()
		Parameters.Add(CreateParameter)
	End Function

	Public Sub ClearParameters()
		Parameters.Clear()
	End Sub

	Public Function ExecuteStream() As Stream
		Dim template As New XmlDocument()
		If CommandType = SqlXmlCommandType.TemplateFile Then
			template.Load(AppPath(CommandText))
		Else
			template.LoadXml(CommandText)
		End If

		Dim elements As New List(Of XmlElement)
		For Each element As XmlElement In template.SelectNodes("//*")
			If element.NamespaceURI = SqlNs OrElse element.NamespaceURI = UpdgNs Then elements.Add(element)
		Next

		Dim values As New Dictionary(Of String, Object)
		For Each param As XmlElement In template.GetElementsByTagName("param", SqlNs)
			Dim name As String = "@" & param.GetAttribute("name")
			Dim value As Object = If(param.InnerText = "", DBNull.Value, param.InnerText)
			For Each given As SqlXmlParameter In Parameters
				If given.Name = name OrElse "@" & given.Name = name Then value = given.Value
			Next
			values(name) = value
		Next

		Using connection As New SqliteConnection(ConnectionString)
			connection.Open()
			For Each element As XmlElement In elements
				If element.LocalName = "header" Then
					element.ParentNode.RemoveChild(element)
				ElseIf element.LocalName = "query" OrElse element.LocalName = "sync" Then
					' The query's rows, or its error, take the place of the sql:query or updg:sync element.
					Dim results As XmlDocumentFragment = template.CreateDocumentFragment()
					Try
						If element.LocalName = "query" Then RunQuery(element.InnerText, connection, values, results) Else RunSync(element, connection)
					Catch ex As SqliteException
						results.RemoveAll()
						results.AppendChild(template.CreateProcessingInstruction("MSSQLError", _
							"HResult=""0x80004005"" Source=""Microsoft.Data.SqlXml"" Description=""" & _
							ex.Message.Replace("""", "'").Replace("?>", "? >") & """"))
					End Try
					element.ParentNode.ReplaceChild(results, element)
				End If
			Next
		End Using

		Dim stream As New MemoryStream()
		Dim settings As New XmlWriterSettings()
		settings.OmitXmlDeclaration = True
		settings.Encoding = New UTF8Encoding(False)
		Using writer As XmlWriter = XmlWriter.Create(stream, settings)
			template.DocumentElement.WriteTo(writer)
		End Using
		stream.Position = 0
		Return stream
	End Function

	Private Shared Function AppPath(ByVal path As String) As String
		Return System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path)
	End Function

	' Appends one element a row of a FOR XML query to results: "row" for RAW, the table's name for AUTO.
	Private Shared Sub RunQuery(ByVal sql As String, ByVal connection As SqliteConnection, _
			ByVal values As Dictionary(Of String, Object), ByVal results As XmlDocumentFragment)
		Dim forXml As Match = Regex.Match(sql, "\s+FOR\s+XML\s+(RAW|AUTO)\b[^;]*;?\s*$", RegexOptions.IgnoreCase)
		If forXml.Success Then sql = sql.Substring(0, forXml.Index)
		Using command As New SqliteCommand(sql, connection)
			For Each value As KeyValuePair(Of String, Object) In values
				If Regex.IsMatch(sql, Regex.Escape(value.Key) & "\b") Then command.Parameters.AddWithValue(value.Key, value.Value)
			Next
			Using reader As SqliteDataReader = command.ExecuteReader()
				Do
					If forXml.Success AndAlso reader.FieldCount > 0 Then
						Dim name As String = "row"
						If forXml.Groups(1).Value.ToUpperInvariant() = "AUTO" Then
							name = CStr(reader.GetSchemaTable().Rows(0)("BaseTableName"))
						End If
						While reader.Read()
							Dim row As XmlElement = results.OwnerDocument.CreateElement(name)
							For i As Integer = 0 To reader.FieldCount - 1
								If Not reader.IsDBNull(i) Then row.SetAttribute(XmlConvert.EncodeLocalName(reader.GetName(i)), _
									Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture))
							Next
							results.AppendChild(row)
						End While
					End If
				Loop While reader.NextResult()
			End Using
		End Using
	End Sub

	' Runs one updategram sync block in a transaction: before and after at the same position update
	' that row, after alone inserts, before alone deletes. Each element names its table and each
	' attribute a column; the values are bound as parameters.
	Private Shared Sub RunSync(ByVal sync As XmlElement, ByVal connection As SqliteConnection)
		Dim befores As New List(Of XmlElement)
		Dim afters As New List(Of XmlElement)
		For Each block As XmlNode In sync.ChildNodes
			If block.NamespaceURI = UpdgNs Then
				For Each row As XmlNode In block.ChildNodes
					If row.NodeType = XmlNodeType.Element Then
						If block.LocalName = "before" Then befores.Add(CType(row, XmlElement)) Else afters.Add(CType(row, XmlElement))
					End If
				Next
			End If
		Next

		Using transaction As SqliteTransaction = connection.BeginTransaction()
			For i As Integer = 0 To Math.Max(befores.Count, afters.Count) - 1
				Dim before As XmlElement = If(i < befores.Count, befores(i), Nothing)
				Dim after As XmlElement = If(i < afters.Count, afters(i), Nothing)
				Using command As New SqliteCommand(connection)
					command.Transaction = transaction
					If before Is Nothing Then
						Dim pairs As String() = Bind(command, after)
						command.CommandText = "INSERT INTO " & Quote(after.LocalName) & " (" & _
							String.Join(", ", Array.ConvertAll(pairs, Function(p) p.Substring(0, p.LastIndexOf(" = ")))) & ") VALUES (" & _
							String.Join(", ", Array.ConvertAll(pairs, Function(p) p.Substring(p.LastIndexOf(" = ") + 3))) & ")"
					ElseIf after Is Nothing Then
						command.CommandText = "DELETE FROM " & Quote(before.LocalName) & " WHERE " & String.Join(" AND ", Bind(command, before))
					Else
						command.CommandText = "UPDATE " & Quote(before.LocalName) & " SET " & String.Join(", ", Bind(command, after)) & _
							" WHERE " & String.Join(" AND ", Bind(command, before))
					End If
					command.ExecuteNonQuery()
				End Using
			Next
			transaction.Commit()
		End Using
	End Sub

	' Binds each attribute of the row as a parameter and returns "column = @pN" for each.
	Private Shared Function Bind(ByVal command As SqliteCommand, ByVal row As XmlElement) As String()
		Dim pairs As New List(Of String)
		For Each attribute As XmlAttribute In row.Attributes
			If attribute.NamespaceURI = "" Then
				Dim name As String = "@p" & command.Parameters.Count
				command.Parameters.AddWithValue(name, attribute.Value)
				pairs.Add(Quote(attribute.LocalName) & " = " & name)
			End If
		Next
		Return pairs.ToArray()
	End Function

	Private Shared Function Quote(ByVal name As String) As String
		Return """" & name.Replace("""", """""") & """"
	End Function
End Class

' T-SQL's varchar(n) as a type name: gives the length, which CONVERT cuts its result to.
<SqliteFunction(Name:="varchar", Arguments:=1, FuncType:=FunctionType.Scalar)> _
Friend Class VarcharFunction
	Inherits SqliteFunction

	Public Overrides Function Invoke(ByVal args() As Object) As Object
		Return args(0)
	End Function
End Class

' T-SQL's CONVERT(varchar(n), date, style) for styles 1 (mm/dd/yy), 101 (mm/dd/yyyy) and
' 120 (yyyy-mm-dd hh:mi:ss), from ISO or m/d/yyyy text; other text is only cut to n.
<SqliteFunction(Name:="CONVERT", Arguments:=3, FuncType:=FunctionType.Scalar)> _
Friend Class ConvertFunction
	Inherits SqliteFunction

	Public Overrides Function Invoke(ByVal args() As Object) As Object
		If IsDBNull(args(1)) Then Return args(1)
		Dim text As String = Convert.ToString(args(1), CultureInfo.InvariantCulture)
		Dim value As Date
		If Date.TryParseExact(text, New String() {"yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "M/d/yyyy"}, _
				CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then
			Select Case Convert.ToInt32(args(2))
				Case 1
					text = value.ToString("MM/dd/yy", CultureInfo.InvariantCulture)
				Case 101
					text = value.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
				Case 120
					text = value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
			End Select
		End If
		Return text.Substring(0, Math.Min(text.Length, Convert.ToInt32(args(0))))
	End Function
End Class
