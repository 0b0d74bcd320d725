''' <summary>
''' Plain data classes hold Guid keys plus navigation properties for vacation blocks, their
''' assignments, generic parent-child links and contract items. Each Urlaubssperren owns a
''' collection of Urlaubssperrenzuweisungen, and each assignment navigates back to its block.
''' Verbindungen stores only integer type codes and keys, with no navigation. Vertragsobjekte keeps
''' sale and calculation amounts with a validity range. Navigation properties are Overridable so a
''' derived class can replace them.
''' </summary>
Public Class Urlaubssperren
Public Sub New()
' Starting with an empty HashSet lets code add assignments to a new block without a null check,
' and the set does not add the same instance twice.
Me.Urlaubssperrenzuweisungen = New HashSet(Of Urlaubssperrenzuweisungen)()
End Sub

    Public Property SperreUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Start As Nullable(Of Date)
    Public Property Ende As Nullable(Of Date)
    Public Property Sperrlevel As Integer
    Public Property Grund As String
    Public Property ZeitraumKategorieUID As Nullable(Of System.Guid)
    Public Property ZeitraumGruppeUID As Nullable(Of System.Guid)
    Public Property ZeitraumUID As Nullable(Of System.Guid)

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Zeiträume As Zeiträume
    Public Overridable Property Urlaubssperrenzuweisungen As ICollection(Of Urlaubssperrenzuweisungen)

End Class

Public Class Urlaubssperrenzuweisungen
    Public Property ZuweisungUID As System.Guid
    ''' <summary>
    ''' These plain Guid keys always hold a value, and an unset key stays Guid.Empty rather than
    ''' Nothing.
    ''' </summary>
    Public Property SperreUID As System.Guid
    Public Property FirmaUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property Urlaubssperren As Urlaubssperren

End Class

Public Class Verbindungen
    Public Property ParentType As Integer
    Public Property ParentUID As System.Guid
    Public Property ChildType As Integer
    Public Property ChildUID As System.Guid

End Class

Public Class Vertragsobjekte
    Public Property VertragsObjektUID As System.Guid
    Public Property VertragUID As System.Guid
    Public Property ArtikelUID As System.Guid
    Public Property Anzahl As Integer
    ''' <summary>
    ''' Single keeps about seven significant digits, and nothing here derives the brutto amount from
    ''' netto plus MwSt.
    ''' </summary>
    Public Property BetragNetto As Single
    Public Property BetragMwSt As Single
    Public Property BetragBrutto As Single
    Public Property KalkNetto As Single
    Public Property KalkMwSt As Single
    Public Property KalkBrutto As Single
    Public Property GültigAb As Date
    Public Property GültigBis As Nullable(Of Date)
    Public Property Notiz As String

    Public Overridable Property FST_Vertragsartikel As FST_Vertragsartikel
    Public Overridable Property Verträge As Verträge

End Class
