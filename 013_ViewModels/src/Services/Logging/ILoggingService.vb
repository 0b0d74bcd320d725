' Defines the three event log names and a contract for writing one event log entry.
Namespace Services.Logging
    Public Enum EventLogName
        Application
        Security
        System
    End Enum
    Public Interface ILoggingService
        Sub WriteToEventLog(entry As EventLogEntry)
    End Interface
End Namespace
