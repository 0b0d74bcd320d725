Imports HumanResourcesEnums

Namespace Common
''' <summary>
''' One recipient assignment. The linked object is identified by LinkType with LinkUID, and the
''' recipient by ReceiverType with ReceiverUID. Name, short name, color and icon are extra values
''' kept next to the recipient's Guid.
''' </summary>
Public Class Receiver

    ''' <summary>
    ''' Guid der Zuweisung.
    ''' </summary>
    Property AssignmentUID() As Guid

    ''' <summary>
    ''' Zeitpunkt der letzten Änderung.
    ''' </summary>
    Property ChangedAt() As Date

    ''' <summary>
    ''' Zeitpunkt der Zuweisung.
    ''' </summary>
    Property CreatedAt() As Date

    ''' <summary>
    ''' LinkTyp des verlinkten Objektes.
    ''' </summary>
    Property LinkType As EmpfängerLinkTypen

    ''' <summary>
    ''' Guid des Objekts, zudem ein Link existiert.
    ''' </summary>
    Property LinkUID As Guid

    ''' <summary>
    ''' Notizfeld für den Empfänger.
    ''' </summary>
    Property Note() As String

    ''' <summary>
    ''' Farbe des Empfängers.
    ''' </summary>
    Property ReceiverColor() As Integer

    ''' <summary>
    ''' Icon des Empfängers
    ''' </summary>
    Property ReceiverIcon() As Byte()

    ''' <summary>
    ''' Name des Empfängers
    ''' </summary>
    Property ReceiverName() As String

    ''' <summary>
    ''' Kurzname des Empfängers
    ''' </summary>
    Property ReceiverShortname() As String

    ''' <summary>
    ''' Type des Empfängers
    ''' </summary>
    Property ReceiverType() As EmpfängerTypen

    ''' <summary>
    ''' Guid des Empfängers
    ''' </summary>
    Property ReceiverUID() As Guid

End Class

End Namespace
