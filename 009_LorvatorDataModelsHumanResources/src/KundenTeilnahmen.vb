''' <summary>
''' Links one Kunden record to one Kundenaktionen record through KundeUID and AktionUID, with its
''' own TeilnahmeUID and a free-text Notiz.
''' </summary>
Public Class KundenTeilnahmen
    Public Property TeilnahmeUID As Guid
    Public Property AktionUID As Guid
    Public Property KundeUID As Guid
    Public Property Notiz As String


    Public Overridable Property Kunden As Kunden
    Public Overridable Property Kundenaktionen As Kundenaktionen

End Class
