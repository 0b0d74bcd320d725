' Stores separate Lesen, Schreiben and Löschen flags, plus Storno, for the FST_Rollen given by
' RolleUID and one ProgID, FensterID and FunktionsID combination.
Partial Public Class FST_Rollenrechte

Public Property RollenrechtUID As System.Guid
Public Property RolleUID As System.Guid
Public Property ProgID As Integer
Public Property FensterID As Integer
Public Property FunktionsID As Integer
Public Property Lesen As Boolean
Public Property Schreiben As Boolean
Public Property Löschen As Boolean
Public Property Storno As Boolean

Public Overridable Property FST_Rollen As FST_Rollen

End Class
