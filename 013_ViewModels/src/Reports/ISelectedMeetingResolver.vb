' Supplies the selected meeting's Guid as a nullable, so Nothing is possible.
Namespace Reports
Public Interface ISelectedMeetingResolver

    ReadOnly Property MeetingId As Guid?

End Interface
End Namespace
