Module modEventLog

    '----------------------------------------------------------------------------------------------------
    'Purpose : Writes a message as an information entry to the Application event log under the given
    '          source, and creates that source first when it does not exist yet.
    '----------------------------------------------------------------------------------------------------
    Public Sub WriteToEventLog(ByVal entry As String, ByVal source As String)
        Try
            If Not EventLog.SourceExists(source) Then
                EventLog.CreateEventSource(source, "Application")
            End If
            EventLog.WriteEntry(source, entry, EventLogEntryType.Information)
        Catch
        End Try
    End Sub

End Module
