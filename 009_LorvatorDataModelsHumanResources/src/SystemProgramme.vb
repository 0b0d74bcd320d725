''' <summary>
''' Links one system, by SystemUID, to a Basisartikel under its own ZuweisungUID, with a version
''' text, an optional status and a GültigAb/GültigBis range whose nullable ends may stay open.
''' </summary>
Public Class SystemProgramme

    Public Property ZuweisungUID As Guid
    Public Property SystemUID As Guid
    Public Property BasisartikelUID As Guid
    Public Property StatusUID As Guid?
    Public Property Version As String
    Public Property Notiz As String
    Public Property GültigAb As Date?
    Public Property GültigBis As Date?
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Basisartikel As Basisartikel

    Public Overridable Property SystemInfos As SystemInfo


End Class
