' Plain record of one person linked to a Termine entry through TerminUID, holding free-text name,
' contact and note fields plus integer Status and Typ codes.
Imports HumanResourcesEnums
Public Class TerminFremdteilnehmer
    Public Property FremdteilnehmerUID As Guid
    Public Property TerminUID As Guid
    Public Property Vorname As String
    Public Property Nachname As String
    Public Property Funktion As String
    Public Property KdNr As Integer
    Public Property TelefonMobil As String
    Public Property TelefonGeschäftlich As String
    Public Property TelefonPrivat As String
    Public Property Email As String
    Public Property Notiz As String
    Public Property Status As Integer
    Public Property Typ As Integer

    ''' <summary>
    ''' Overridable so a subclass can supply the related Termine entry.
    ''' </summary>
    Public Overridable Property Termine As Termine

End Class
