' Pairs one FST_Rollen with one CustomizationObjects entry through RolleUID and
' CustomizationObjectUID, plus matching references, and stores a Sichtbar flag for that pair.
Partial Public Class FST_Rollen_CustomizationObjects

Public Property UID As System.Guid
Public Property CustomizationObjectUID As System.Guid
Public Property RolleUID As System.Guid
Public Property Sichtbar As Boolean

Public Overridable Property CustomizationObjects As CustomizationObjects
Public Overridable Property FST_Rollen As FST_Rollen

End Class
