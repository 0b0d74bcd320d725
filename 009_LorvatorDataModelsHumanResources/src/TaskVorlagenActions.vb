' Holds one action of a task template as plain properties, linked to its template, an optional
' type and an ADR_Beschäftigungen entry through navigation properties. No logic runs here.
Option Strict On
Option Explicit On

Imports HumanResourcesEnums

Public Class TaskVorlagenActions

    Public Property ActionUID As Guid 'ActionUID
    Public Property TaskVorlageUID As Guid 'TaskVorlageUID
    Public Property TypeUID As System.Guid? 'TypeUID
    Public Property Titel As String 'Titel
    Public Property Status As Integer 'Status
    Public Property Text As String 'Text
    Public Property BearbeiterUID As System.Guid? 'BearbeiterUID
    ''' <summary>
    ''' Nullable, so Nothing means no offset is stored, which differs from an offset of zero days.
    ''' </summary>
    Public Property FälligkeitDelta As Double? 'Fälligkeit (Tage)
    Public Property ErinnerungDelta As Double? 'Erinnerung (Tage)
    ''' <summary>
    ''' The brackets are needed because Step is a reserved word in Visual Basic.
    ''' </summary>
    Public Property [Step] As Integer 'Reihenfolge

    Public Overridable Property Typen As Typen
    Public Overridable Property TaskVorlagen As TaskVorlagen
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
