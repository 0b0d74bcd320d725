' Holds one history entry: a linked record and its type, an editor, time, action code and note,
' plus navigation to ADR_Beschäftigungen.
Imports System.ComponentModel.DataAnnotations
Public Class Historieneinträge

    Public Property HistorienEintragUID As Guid
    Public Property BearbeiterUID As Guid
    Public Property LinkUID As Guid
    Public Property LinkTyp As Int32
    ''' <summary>
    ''' Nullable, so an entry may have no timestamp.
    ''' </summary>
    Public Property Zeitpunkt As Nullable(Of DateTime)
    Public Property Aktion As Int32
    Public Property ProgID As Int32
    Public Property Notiz As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
