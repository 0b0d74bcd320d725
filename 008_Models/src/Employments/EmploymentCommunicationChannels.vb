Namespace Employments
''' <summary>
''' Class describes communication channels.
''' </summary>
Public Class EmploymentCommunicationChannels
  ''' <summary>
  ''' Guid of the employment whose two e-mail addresses this holds.
  ''' </summary>
  Public Property EmploymentId As Guid
  Public Property Email1 As String
  Public Property Email2 As String
End Class
End Namespace
