''' <summary>
''' Record with text fields, nullable Beginn and Ende dates, nullable Double Wochenstunden and
''' Monatslohn, and a Storno flag. Overridable ADR and FST_Abrechnungsmodelle properties sit beside
''' MitarbeiterUID and AbrechnungsmodellUID, and nothing in the class keeps each Guid in step with
''' its reference.
''' </summary>
Public Class ADR_Fremdbeschäftigungen

    Public Property FremdbeschäftigungUID As System.Guid

    Public Property MitarbeiterUID As System.Guid

    Public Property Bezeichnung As String

    Public Property Beginn As Date?

    Public Property Ende As Date?

    Public Property Firma As String

    Public Property BetriebZusatz As String

    Public Property Straße As String

    Public Property PLZOrt As String

    Public Property AbrechnungsmodellUID As System.Guid

    Public Property Wochenstunden As Double?

    Public Property Monatslohn As Double?

    Public Property Storno As Boolean

    Public Overridable Property ADR As ADR

    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle

End Class
