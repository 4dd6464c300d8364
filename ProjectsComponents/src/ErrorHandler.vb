' Writes each message as an Error entry in the Application event log under the "Projects" source,
' registering that source first if it does not exist.
Imports System.Diagnostics
Public Class ErrorHandler

	'Writes to EventLog

	Public Shared Sub Log(ByVal logMessage As String)

		If Not System.Diagnostics.EventLog.SourceExists("Projects") Then
			System.Diagnostics.EventLog.CreateEventSource("Projects", "Application")
		End If

		Dim elog As EventLog
		If IsNothing(elog) Then
			elog = New System.Diagnostics.EventLog("Application")
			elog.Source = "Projects"
		End If

		elog.WriteEntry(logMessage, EventLogEntryType.Error)
		elog.Dispose()
	End Sub

End Class
