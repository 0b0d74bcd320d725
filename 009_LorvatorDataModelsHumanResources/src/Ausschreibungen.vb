' Entity Framework entity keyed by AusschreibungUID, with a required StelleUID and optional
' category, group and status keys. It has a required Start date, an optional Ende date and seven
' weekday flags from Mo to So. Child AusschreibungsBeschreibungen and Bewerbungen rows hang off it
' as collections that start empty.
Imports System.Data.Entity.Spatial

Public Class Ausschreibungen

#Region "Properties"

    Public Property AusschreibungUID As Guid
    Public Property StelleUID As Guid
    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property StatusUID As Guid?
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Start As Date
    Public Property Ende As Date?
    Public Property Mo As Boolean
    Public Property Di As Boolean
    Public Property Mi As Boolean
    ''' <summary>
    ''' Do is a Visual Basic keyword, so the property name must be escaped in brackets.
    ''' </summary>
    Public Property [Do] As Boolean
    Public Property Fr As Boolean
    Public Property Sa As Boolean
    Public Property So As Boolean
    Public Property Anbieter As String
    Public Property Storno As Boolean

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property AusschreibungsBeschreibungen As ICollection(Of AusschreibungsBeschreibungen) = New HashSet(Of AusschreibungsBeschreibungen)
    Public Overridable Property Stellen As Stellen
    Public Overridable Property Bewerbungen As ICollection(Of Bewerbungen) = New HashSet(Of Bewerbungen)
    Public Overridable Property Statuswerte As Statuswerte

#End Region ' Properties

End Class
