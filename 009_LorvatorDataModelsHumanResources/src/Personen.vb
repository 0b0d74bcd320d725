' Entity Framework entity for a person, keyed by the Guid PersonUID. Scalar properties hold
' contact, seating, catering and note data. Nullable Guid keys mark optional links to a category,
' group or picture. The Overridable navigation properties let Entity Framework substitute
' lazy-loading proxies. Each collection starts as an empty HashSet, so a new instance can take
' participations or connections without a null check.
Imports System.Data.Entity
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class Personen

  Public Property PersonUID As Guid
  Public Property ErstellerUID As Guid
  ''' <summary>
  ''' A Nothing key means no category, group or picture is linked, whereas ErstellerUID can never be
  ''' empty by its type.
  ''' </summary>
  Public Property KategorieUID As Guid?
  Public Property GruppeUID As Guid?

  Public Property BildUID As Guid?

  Public Property IdPräfix As String
  Public Property Id As Integer
  Public Property Anrede As String
  Public Property Vorname As String
  Public Property Nachname As String
  Public Property Rufname As String
  Public Property Kürzel As String
  Public Property Strasse As String
  Public Property PLZ As String
  Public Property Ort As String
  Public Property Firma As String
  Public Property Funktion As String
  Public Property TelefonMobil As String
  Public Property TelefonGeschäftlich As String
  Public Property TelefonPrivat As String
  Public Property Email As String
  Public Property Geschlecht As Boolean

  Public Property Geburtsdatum As Date?

  Public Property Herkunft As String
  Public Property Passwort As String
  Public Property VIPLevel As Integer
  Public Property StandardTischNr As Integer

  Public Property SpeisenInfo As String
  Public Property GetränkeInfo As String
  Public Property Notiz As String
  Public Property ErfasstAm As Date


  Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
  Public Overridable Property Gruppen As Gruppen
  Public Overridable Property Kategorien As Kategorien
  Public Overridable Property BinäreObjekte As BinäreObjekte
  Public Overridable Property Personenteilnahmen As ICollection(Of Personenteilnahmen) = New HashSet(Of Personenteilnahmen)
  Public Overridable Property Personenverbindungen As ICollection(Of Personenverbindungen) = New HashSet(Of Personenverbindungen)
  ''' <summary>
  ''' Personenverbindungen holds two Personen references, and these two collections of the same type
  ''' line up with them.
  ''' </summary>
  Public Overridable Property Personenverbindungen1 As ICollection(Of Personenverbindungen) = New HashSet(Of Personenverbindungen)

End Class
