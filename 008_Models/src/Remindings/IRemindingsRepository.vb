Imports HumanResourcesEnums

Namespace Remindings
    ''' <summary>
    ''' Hat Eigenschaften die in der Anzeige von Sachbegriffen verwendet werden. Wird auch als Kapsel für Textfeld oder Fläche und Datum verwendet.
    ''' </summary>
    Public Interface IRemindable
        ''' <summary>
        ''' Date is nullable, so the type allows a remindable without a date.
        ''' </summary>
        Property Name As String
        Property RtfText As String
        Property [Date] As Date?
    End Interface

    Public Interface IRemindingsDataComponent
        ReadOnly Property Remindings As IRemindingsRepository
    End Interface

    ''' <summary>
    ''' Stellt ein Unit-Of-Work für das Anlegen, Editieren und Löschen von Sachbegriffen sowie das Protokoll zeigen zur Verfügung
    ''' </summary>
    Public Interface IRemindingsRepository
        '''<summary>
        ''' Setzt ein Lesezeichen in einem Arbeitsplaner für einen bestimmten Sachbegriff
        '''</summary>
        Sub AddReadMark(reminding As Reminding)

        '''<summary>
        ''' Setzt eine Wiedervorlage in einem Arbeitsplaner für einen bestimmten Sachbegriff
        '''</summary>
        Sub RemindAgain(reminding As Reminding, time As DateTime)

        ''' <summary>
        ''' holt alle X# bis zu einer Deadline
        ''' </summary>
        ''' <param name="getReadRemindings">gelesene Wiedervorlagen auch mit zurückliefern</param>
        Function GetRemindings(employmentId As Guid, Optional deadline? As Date = Nothing, Optional getReadRemindings As Boolean = False) As IEnumerable(Of Reminding)

        ''' <summary>
        ''' holt alle X# zu einem Objekt
        ''' </summary>
        Function GetRemindings(employmentId As Guid, linkType As NotificationLinkTyp, linkId As Guid) As IEnumerable(Of Reminding)


        ''' <summary>
        ''' These change methods carry the entity name. ClearChanges discards what they queued and
        ''' SaveChanges writes it.
        ''' </summary>
        Sub AddReminding(reminding As Reminding)
        Sub RemoveReminding(reminding As Reminding)
        Sub MarkRemindingAsChanged(reminding As Reminding)
        Sub ClearChanges()
        Sub SaveChanges()
    End Interface

End Namespace
