' Holds an FST_Rollen record identified by RolleUID, with integer Typ, Gruppe and Kategorie fields
' and, unlike the Reservierungs classes, no integer Id. Four collections start as empty HashSets.
' FST_Rollenrechte and FST_Rollen_CustomizationObjects rows point back here through RolleUID and
' an FST_Rollen reference.
Partial Public Class FST_Rollen

Public Property RolleUID As System.Guid
Public Property Bezeichnung As String
Public Property Kürzel As String
Public Property SortId As Integer
Public Property Farbe As Integer
Public Property Typ As Integer
Public Property Gruppe As Integer
Public Property Kategorie As Integer
Public Property Storno As Boolean

Public Overridable Property FST_Benutzerrollen As ICollection(Of FST_Benutzerrollen) = New HashSet(Of FST_Benutzerrollen)
Public Overridable Property FST_Rollen_CustomizationObjects As ICollection(Of FST_Rollen_CustomizationObjects) = New HashSet(Of FST_Rollen_CustomizationObjects)
Public Overridable Property FST_Rollenrechte As ICollection(Of FST_Rollenrechte) = New HashSet(Of FST_Rollenrechte)
Public Overridable Property Nachrichtenempfänger As ICollection(Of Nachrichtenempfänger) = New HashSet(Of Nachrichtenempfänger)

End Class
