''' <summary>
''' Entity Framework entity with a required AufgabenVorlageUID, optional category and group keys, an
''' integer Typ, optional GültigAb/GültigBis dates and lazy-loadable navigations.
''' </summary>
Public Class Autoanlagen

#Region "Properties"

    Public Property AutoanlageUID As Guid
    Public Property AufgabenVorlageUID As Guid
    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property Typ As Integer
    Public Property GültigAb As Date?
    Public Property GültigBis As Date?
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property TaskVorlagen As TaskVorlagen

#End Region ' Properties

End Class
