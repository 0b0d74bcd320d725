''' <summary>
''' Assigns a property definition to a family member with a text value and remark, referencing both
''' by key and navigation.
''' </summary>
Public Class ADR_FamilienmitgliedProperties

    Public Property ZuweisungUID As Guid

    Public Property FamilienmitgliedUID As Guid

    Public Property PropertyUID As Guid

    Public Property Wert As String

    Public Property Bemerkung As String

    Public Overridable Property ADR_Familienmitglieder As ADR_Familienmitglieder

    Public Overridable Property FST_Properties As FST_Properties

End Class
