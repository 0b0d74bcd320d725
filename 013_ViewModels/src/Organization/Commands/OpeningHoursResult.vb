' Holds a working time window as two TimeSpan values, a start and an end.
Imports System

Namespace Organization.Commands

  Public Class OpeningHoursResult

    Public Property WorkFrom As TimeSpan
    Public Property WorkUntil As TimeSpan

  End Class

End Namespace
