' Writes a message to the Windows event log under a named source, registers that source on first
' use, and returns True or False instead of throwing.
Imports System.Data.OleDb

Namespace Utilities
    Public Class MyErrorLogger

        Public Shared Function WriteToEventLog(ByVal entry As String, Optional ByVal appName As String = "Espirit", Optional ByVal eventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal logName As String = "Application") As Boolean
            Dim objEventLog As New EventLog()

            Try
                'Register the App as an Event Source
                If Not EventLog.SourceExists(appName) Then
                    ' logName only counts here; a source that already exists keeps the log it was
                    ' first registered to.
                    EventLog.CreateEventSource(appName, logName)
                End If

                objEventLog.Source = appName

                objEventLog.WriteEntry(entry, eventType)

                Return True

            Catch Ex As Exception
                ' Any exception, including one from registering the source, is returned as False
                ' and its details are dropped.
                Return False
            Finally
                objEventLog.Dispose()
            End Try
        End Function

    End Class
End Namespace
