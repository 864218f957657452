''' <summary>
''' Writes the clock layer's messages to the system event log (callers:
''' HandPunchBusinessObject and 030). Where the event log cannot be written (no registered source, no rights,
''' Mono, whose event log keeps nothing) the message goes to standard error instead, so logging never stops a job.
''' </summary>
Namespace Utilities

    Public Class MyErrorLogger

        Private Const ORIGEN_DEFAULT As String = "Espirit"
        Private Const LOG_DEFAULT As String = "Application"

        Public Shared Sub WriteToEventLog(ByVal Mensaje As String, Optional ByVal Tipo As EventLogEntryType = EventLogEntryType.Information)
            WriteToEventLog(Mensaje, ORIGEN_DEFAULT, Tipo, LOG_DEFAULT)
        End Sub

        Public Shared Sub WriteToEventLog(ByVal Mensaje As String, ByVal Origen As String, ByVal Tipo As EventLogEntryType, ByVal NombreLog As String)
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                EscribeConsola(Mensaje, Origen, Tipo)
                Exit Sub
            End If
            Try
                If Not EventLog.SourceExists(Origen) Then EventLog.CreateEventSource(Origen, NombreLog)
                EventLog.WriteEntry(Origen, Mensaje, Tipo)
            Catch ex As Exception
                EscribeConsola(Mensaje, Origen, Tipo)
            End Try
        End Sub

        Private Shared Sub EscribeConsola(ByVal Mensaje As String, ByVal Origen As String, ByVal Tipo As EventLogEntryType)
            Console.Error.WriteLine(String.Format("{0} [{1}] {2}: {3}", Now.ToString("yyyy-MM-dd HH:mm:ss"), Origen, Tipo, Mensaje))
        End Sub

    End Class

End Namespace
