' Entity Framework entity for one person's participation record. It ties PersonUID to optional
' category, group, status and inviter keys, and carries seat, access, invitation, payment and
' entry or exit data. Non-nullable numbers and dates always hold a value, zero or Date.MinValue
' unless set, while nullable dates may stay Nothing.
Imports System.Data.Entity
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class Personenteilnahmen

  Public Property TeilnahmeUID As Guid
  Public Property PersonUID As Guid
  Public Property ErfasserUID As Guid
  Public Property KategorieUID As Guid?
  Public Property GruppeUID As Guid?
  Public Property StatusUID As Guid?
  Public Property EingeladenVonKundeUID As Guid?
  Public Property EingeladenVonMitarbeiterUID As Guid?

  Public Property LinkUID As Guid?
  Public Property LinkTyp As Integer
  Public Property Funktion As String
  Public Property VIPLevel As Integer

  Public Property PlatzInfo1 As String
  Public Property PlatzInfo2 As String
  Public Property Zutrittscode As String
  Public Property Zutrittsart As Integer
  Public Property EingeladenAm As Date?
  ''' <summary>
  ''' Companion counts default to 0, so a record with no companions needs no assignment.
  ''' </summary>
  Public Property BegleitendeErwachsene As Integer
  Public Property BegleitendeKinder As Integer
  Public Property ZusageAbsageAm As Date?

  Public Property Ticketpreis As Single
  ''' <summary>
  ''' Both validity bounds are nullable, so the window may be open at either end.
  ''' </summary>
  Public Property GültigAb As Date?
  Public Property GültigBis As Date?
  Public Property BezahltAm As Date?
  Public Property EintrittAm As Date?
  Public Property AusgangAm As Date?
  Public Property ErfasstAm As Date
  Public Property Notiz As String

  Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
  Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
  Public Overridable Property Gruppen As Gruppen
  Public Overridable Property Kategorien As Kategorien
  Public Overridable Property Personen As Personen
  Public Overridable Property Kunden As Kunden
  Public Overridable Property Statuswerte As Statuswerte

End Class
