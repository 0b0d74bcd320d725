' Entity Framework entity linking PersonUID to VerbundenePersonUID with an optional type key.
' GültigAb is required while GültigBis may be Nothing, which leaves the link's end open.
Imports System.Data.Entity
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class Personenverbindungen

  Public Property VerbindungUID As Guid
  Public Property PersonUID As Guid
  Public Property VerbundenePersonUID As Guid
  Public Property VerbindungstypUID As Guid?
  Public Property GültigAb As Date
  Public Property GültigBis As Date?
  Public Property ErstelltAm As Date

  Public Overridable Property Personen As Personen
  Public Overridable Property Personen1 As Personen
  Public Overridable Property Typen As Typen

End Class
