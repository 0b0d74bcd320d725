Namespace EventManagement
  ''' <summary>
  ''' The agenda of an event; DurationSpans is the unit its durations are entered in.
  ''' </summary>
  Partial Public Class AgendaViewModel

    Public Enum DurationSpans
      Days
      Hours
      Minutes
    End Enum

  End Class
End Namespace
