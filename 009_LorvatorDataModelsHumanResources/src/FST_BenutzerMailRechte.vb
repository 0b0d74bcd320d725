' Entity row that ties one e-mail address to a user through BenutzerUID and FST_Benutzer. Lesen,
' Senden, Empfangen and Aktiv are stored as Integers, not Booleans.
Partial Public Class FST_BenutzerMailRechte


  Public Property MailRechtUID As Guid
  Public Property BenutzerUID As Guid
  Public Property EmailAdresse As String
  Public Property Lesen As Integer
  Public Property Senden As Integer
  Public Property Empfangen As Integer
  Public Property SortId As Integer
  Public Property Aktiv As Integer

  Public Overridable Property FST_Benutzer As FST_Benutzer
  Public Overridable Property FST_BenutzerMailStandards As ICollection(Of FST_BenutzerMailStandards) = New HashSet(Of FST_BenutzerMailStandards)

End Class
