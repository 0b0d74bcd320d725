' Entity Framework entity for one user record. The scalar properties map to columns. The
' Overridable properties are navigation links, which the framework can override in proxies so that
' related rows load on demand. The class is Partial, so other files may declare more members.
' Related entities, such as the mail-rights rows, point back to this class through their own
' BenutzerUID and FST_Benutzer members.
Imports HumanResources.Enums
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity

Partial Public Class FST_Benutzer


  ''' <summary>
  ''' Key value that FST_BenutzerMailRechte repeats in its BenutzerUID to refer back to this user.
  ''' </summary>
  Public Property BenutzerUID As Guid
  Public Property Vorname As String
  Public Property Nachname As String
  Public Property Rufname As String
  Public Property Kürzel As String
  Public Property Anmeldename As String
  Public Property Passwort As String
  Public Property PasswortAlternativ As String
  Public Property Email As String
  Public Property SMS As String
  Public Property TelefonFirma As String
  Public Property TelefonMobil As String
  Public Property Systembenutzer As Boolean
  ''' <summary>
  ''' Screen, Left, Top, Width, Height and Maximized are plain columns, and this class does no range
  ''' or consistency checks on them.
  ''' </summary>
  Public Property Screen As Integer
  Public Property Left As Integer
  Public Property Top As Integer
  Public Property Width As Integer
  Public Property Height As Integer
  Public Property Maximized As Boolean
  Public Property Storno As Boolean
  ''' <summary>
  ''' These keys are non-nullable Guids, so every row carries a value for each of them, while the
  ''' Nullable(Of Guid) keys further down may be Nothing.
  ''' </summary>
  Public Property PlanungsstandardansichtUID As Guid
  Public Property DPStandardlayoutUID As Guid
  Public Property ZMStandardlayoutUID As Guid
  Public Property AHStandardlayoutUID As Guid
  Public Property KBStandardlayoutUID As Guid
  Public Property BWStandardlayoutUID As Guid
  Public Property BeschäftigungUID As Nullable(Of Guid)
  Public Property UserTyp As Integer
  Public Property Aktiv As Boolean
  ''' <summary>
  ''' Both dates are nullable and stored independently, and this class never compares them.
  ''' </summary>
  Public Property GültigAb As Nullable(Of Date)
  Public Property GültigBis As Nullable(Of Date)
  Public Property StandardRibbonOfficeUID As Nullable(Of Guid)

  ''' <summary>
  ''' Each collection starts as an empty HashSet, so code can add to it on a new instance without a
  ''' null check, and adding an item the set already holds has no effect.
  ''' </summary>
  Public Overridable Property ADR_Fehlzeiten As ICollection(Of ADR_Fehlzeiten) = New HashSet(Of ADR_Fehlzeiten)
  Public Overridable Property ADR_UpAndDowns As ICollection(Of ADR_UpAndDowns) = New HashSet(Of ADR_UpAndDowns)
  ''' <summary>
  ''' Two single references of this same type that link to other user rows through separate
  ''' relationships; the numeric suffix only tells them apart.
  ''' </summary>
  Public Overridable Property FST_Benutzer1 As FST_Benutzer
  Public Overridable Property FST_Benutzer2 As FST_Benutzer
  Public Overridable Property FST_Benutzerrechte As ICollection(Of FST_Benutzerrechte) = New HashSet(Of FST_Benutzerrechte)
  Public Overridable Property FST_Benutzerrollen As ICollection(Of FST_Benutzerrollen) = New HashSet(Of FST_Benutzerrollen)
  ''' <summary>
  ''' Nachrichtenempfänger appears twice, as do TauschHistorie, Fragebögen and Fragen below: each
  ''' pair holds rows of one type that refer to this user through two different relationships, so
  ''' the two collections are not interchangeable.
  ''' </summary>
  Public Overridable Property Nachrichtenempfänger As ICollection(Of Nachrichtenempfänger) = New HashSet(Of Nachrichtenempfänger)
  Public Overridable Property Nachrichtenempfänger1 As ICollection(Of Nachrichtenempfänger) = New HashSet(Of Nachrichtenempfänger)
  Public Overridable Property Schemen As ICollection(Of Schemen) = New HashSet(Of Schemen)
  Public Overridable Property TauschHistorie As ICollection(Of TauschHistorie) = New HashSet(Of TauschHistorie)
  Public Overridable Property TauschHistorie1 As ICollection(Of TauschHistorie) = New HashSet(Of TauschHistorie)
  Public Overridable Property Reservierungshistorie As ICollection(Of Reservierungshistorie) = New HashSet(Of Reservierungshistorie)
  Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
  Public Overridable Property Fragebögen As ICollection(Of Fragebögen) = New HashSet(Of Fragebögen)
  Public Overridable Property Fragebögen1 As ICollection(Of Fragebögen) = New HashSet(Of Fragebögen)
  Public Overridable Property Fragen As ICollection(Of Fragen) = New HashSet(Of Fragen)
  Public Overridable Property Fragen1 As ICollection(Of Fragen) = New HashSet(Of Fragen)
  Public Overridable Property FST_BenutzerProgramme As ICollection(Of FST_BenutzerProgramme) = New HashSet(Of FST_BenutzerProgramme)
  Public Overridable Property AbgeschlosseneTage As ICollection(Of AbgeschlosseneTage) = New HashSet(Of AbgeschlosseneTage)
  Public Overridable Property Bestandsausgleiche As ICollection(Of Bestandsausgleiche) = New HashSet(Of Bestandsausgleiche)
  Public Overridable Property Tokens As ICollection(Of Tokens) = New HashSet(Of Tokens)
  Public Overridable Property FST_BenutzerMailRechte As ICollection(Of FST_BenutzerMailRechte) = New HashSet(Of FST_BenutzerMailRechte)
  ''' <summary>
  ''' A single reference rather than a collection, so from this side a user links to at most one
  ''' Einstellungen row.
  ''' </summary>
  Public Overridable Property Einstellungen As Einstellungen
  Public Overridable Property ADR_LoginCodes As ICollection(Of ADR_LoginCodes) = New HashSet(Of ADR_LoginCodes)
  Public Overridable Property FST_Terminals As ICollection(Of FST_Terminals) = New HashSet(Of FST_Terminals)

End Class
