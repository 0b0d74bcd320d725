' Entity row holding an Integer Modul value, linked to a single FST_BenutzerMailRechte entry.
Partial Public Class FST_BenutzerMailStandards


  Public Property MailStandardUID As Guid
  Public Property BenutzerMailAdresseUID As Guid
  Public Property Modul As Integer

  Public Overridable Property FST_BenutzerMailRechte As FST_BenutzerMailRechte

End Class
