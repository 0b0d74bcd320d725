''' <summary>
''' Record holding integer Typ and Prio, text Titel and Notiz, a MitarbeiterUID and an Overridable
''' ADR reference.
''' </summary>
Public Class ADR_Interessen

    Public Property InteresseUID As System.Guid

    Public Property MitarbeiterUID As System.Guid

    Public Property Typ As Integer

    Public Property Titel As String

    Public Property Prio As Integer

    Public Property Notiz As String

    Public Overridable Property ADR As ADR

End Class
