Imports System.ComponentModel.DataAnnotations.Schema


''' <summary>
''' Assigns a pay model to an employment from GültigAb on, and GültigBis may stay empty. The three
''' pay amounts are Single, which keeps about seven significant digits, so values such as 0.1 are
''' stored approximately. Overridable navigations let Entity Framework create lazy-loading proxies.
''' </summary>
Public Class ADR_Abrechnungsmodelle

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zu Beschäftigung
    ''' </summary>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.Identity)> _
    Public Property ZuordnungUID() As System.Guid

    ''' <summary>
    ''' Beschäftigungsschlüssel
    ''' </summary>
    Public Property BeschäftigungUID() As System.Guid

    ''' <summary>
    ''' Crossreference Abrechnungsmodellcode
    ''' </summary>
    Public Property AbrechnungsmodellUID() As System.Guid

    ''' <summary>
    ''' Gültigkeitsbeginn
    ''' </summary>
    Public Property GültigAb() As Date


    ''' <summary>
    ''' Gültigkeitsende
    ''' </summary>
    Public Property GültigBis() As Nullable(Of Date)


    ''' <summary>
    ''' Zugeordneter Grundlohn
    ''' </summary>
    Public Property Grundlohn() As Single

    ''' <summary>
    ''' Zugeordneter Stundenlohn
    ''' </summary>
    Public Property Stundenlohn() As Single


    ''' <summary>
    ''' Zugeordneter Monatsgehalt
    ''' </summary>
    Public Property Monatsgehalt() As Single


    ''' <summary>
    ''' Verweisnavigation zur Beschäftigung
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen() As ADR_Beschäftigungen


    ''' <summary>
    ''' Verweisnavigation zum Abrechnungsmodell
    ''' </summary>
    Public Overridable Property FST_Abrechnungsmodelle() As FST_Abrechnungsmodelle

End Class
