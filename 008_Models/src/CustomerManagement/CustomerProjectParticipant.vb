' Links one participant to a project with an enum-typed function, a sort position and a name and
' photo.
Namespace CustomerManagement
Public Class CustomerProjectParticipant

  Public Property AssignmentUID As System.Guid
  Public Property ParticipantUID As System.Guid
  Public Property ProjectUID As System.Guid
  ''' <summary>
  ''' Function is bracketed because it is a Visual Basic keyword.
  ''' </summary>
  Public Property [Function] As HumanResourcesEnums.Kundenprojektfunktionen
  Public Property ParticipantFoto As Byte()
  Public Property ParticipantName As String
  Public Property SortId As Integer

End Class
End Namespace
