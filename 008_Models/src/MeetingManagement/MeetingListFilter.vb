Namespace MeetingManagement
''' <summary>
''' Benötigtes Suchfilter-Objekt um Termine zu laden
''' </summary>
Public Class MeetingListFilter

#Region "Properties"

    ''' <summary>
    ''' gewünschtes Start-Datum des Termins
    ''' </summary>
    Public Property StartDate As Date?

    ''' <summary>
    ''' gewünschtes End-Datum des Termins
    ''' </summary>
    Public Property EndDate As Date?

    ''' <summary>
    ''' Optionale Kategorien-Zuordnungen als UID-Liste
    ''' </summary>
    Public Property Categories As IEnumerable(Of Guid)

    ''' <summary>
    ''' Optional, die Benutzer-Gruppen Zuordnungen als UID-Liste
    ''' </summary>
    Public Property Groups As IEnumerable(Of Guid)

    ''' <summary>
    ''' Optionale Termin-Zustands-Filterung
    ''' 
    ''' 
    ''' *Achtung: *Treffer werden im weiteren aufgeteilt nach Statustyp als Umschalter in der Oberfläche 
    ''' </summary>
    Public Property States As IEnumerable(Of Guid)

    ''' <summary>
    ''' Optionale Sprint-ZUordnungen
    ''' </summary>
    Public Property SprintUID As Guid?

    ''' <summary>
    ''' Optionale Projekt-Zuordnung
    ''' </summary>
    Public Property CustomerProjectUID As Guid?

#End Region

#Region "Benutzer-Einschränkungen"

    ''' <summary>
    ''' Falls gesetzt, nur archivierte oder nur aktive Termine zurückgeben
    ''' </summary>
    Public Property GetArchived As Boolean?

    ''' <summary>
    ''' Optionales Benutzer-Filter: Nur Termine von diesem Benutzer zurück geben
    ''' </summary>
    Public Property EmploymentID As Guid?


#End Region

End Class
End Namespace
