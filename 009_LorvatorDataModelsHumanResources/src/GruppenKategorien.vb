' Assignment record pairing one group with one category by GUID, with navigation properties to
' both.
Imports System.ComponentModel.DataAnnotations

Public Class GruppenKategorien

    Public Property ZuweisungUID As Guid
    Public Property GruppeUID As Guid
    Public Property KategorieUID As Guid

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien

End Class
