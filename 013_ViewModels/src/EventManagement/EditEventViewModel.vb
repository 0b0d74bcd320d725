Namespace EventManagement
  ''' <summary>
  ''' Edits an event; PreparationTimeSpans is the unit its preparation time is entered in.
  ''' </summary>
  Partial Public Class EditEventViewModel

    Public Enum PreparationTimeSpans
      Days
      Hours
      Minutes
    End Enum

  End Class
End Namespace
