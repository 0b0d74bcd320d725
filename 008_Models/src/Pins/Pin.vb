Namespace Pins
''' <summary>
''' Flattened pin: each related record (link, type, target, state, creator) is carried as a key plus
''' display copies, which nothing here keeps in step with the key.
''' </summary>
Public Class Pin
    Public Property PinUID As System.Guid
    ''' <summary>Bedeutung des Linktyps</summary>
    Public Property LinkTypName As String
    ''' <summary>Stellt ein Icon für jeden Verknüpfungstyp dar.</summary>
    Public Property LinkTypIcon As Byte()
    ''' <summary>Typ der Verknüpfung.</summary>
    Public Property LinkTyp As HumanResourcesEnums.PinLinkTyp
    ''' <summary>Bei User zb. 'Vorname Nachname'.</summary>
    Public Property LinkName As String
    ''' <summary>UID des Links für möglichen neuen Aufruf.</summary>
    Public Property LinkUID As System.Guid

    ''' <summary>
    ''' TypUID, PinToUID and StateUID may be Nothing; LinkUID and CreatorUID cannot.
    ''' </summary>
    Public Property TypUID As System.Guid?
    Public Property TypName As String
    Public Property TypSortID As Integer
    ''' <summary>
    ''' Icon fields are raw bytes and may be Nothing.
    ''' </summary>
    Public Property TypIcon As Byte()

    Public Property PinToTyp As HumanResourcesEnums.PinToTyp
    Public Property PinToTypName As String
    Public Property PinToUID As System.Guid?
    Public Property PinToName As String

    Public Property Note As String
    Public Property Prio As HumanResourcesEnums.TaskPrioritäten
    Public Property Titel As String
    Public Property SortID As Integer

    Public Property StateUID As System.Guid?
    Public Property StateLong As String
    Public Property StateShort As String
    Public Property StateIcon As Byte()
    ''' <summary>
    ''' Wann wird das Event starten. Erscheint im Kalender und erzeugen von Terminen zb für FullCalendar.
    ''' </summary>
    Public Property StartDate As DateTime
    ''' <summary>
    ''' Plain DateTime, so an unset value reads as DateTime.MinValue; nothing here keeps EndDate
    ''' after StartDate.
    ''' </summary>
    Public Property EndDate As DateTime
    ''' <summary>
    ''' Name des PinAuthor für die ausführliche Anzeige. Original: tbl_Pins.P_Creator
    ''' </summary>
    Public Property CreatorUID As Guid
    ''' <summary>
    ''' Name des User als vollständige Information. Original: tbl_User.U_LogIn
    ''' </summary>
    Public Property CreatorLong As String
    ''' <summary>
    ''' Name des Pin-Verfassers als Kurz-Information. Original: tbl_User.U_Name
    ''' </summary>
    Public Property CreatorShort As String
    ''' <summary>
    ''' Zuweisungsdatum des Pins an den User. Fragt nach dem tbl_Pins.P_BEGINN
    ''' </summary>
    Public Property CreationDate As DateTime
    'Standard Aktion
    ''' <summary>
    ''' diese Standardaktion wird durchgeführt, wenn auf einen Pin doppelt geklickt wird,
    ''' der auf bestimmte Items verweist, zb. Closekey wird den Pin ausblenden
    ''' </summary>
    Public Property DefaultAction As HumanResourcesEnums.PinStandardAktion
End Class

End Namespace
