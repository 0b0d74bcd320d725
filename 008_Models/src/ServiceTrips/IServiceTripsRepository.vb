Imports HumanResourcesEnums

Namespace ServiceTrips

    ''' <summary>
    ''' Repository für den Zugriff auf Dienstfahrten
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IServiceTripsRepository

        ''' <summary>
        ''' Fügt eine neue Dienstfahrt zum Repository hinzu
        ''' </summary>
        ''' <param name="trip"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal trip As ServiceTrip)

        ''' <summary>
        ''' Löscht eine Dienstfahrt aus dem Repository
        ''' </summary>
        ''' <param name="trip"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal trip As ServiceTrip)

        ''' <summary>
        ''' Aktualisiert die Verfolgung von Änderungen der angegebenen Dienstfahrt 
        ''' </summary>
        ''' <param name="trip"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal trip As ServiceTrip)

        ''' <summary>
        ''' Löscht die Verfolgung aller Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert die vorgenommenen Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub SaveChanges()

        ''' <summary>
        ''' Liefert alle zur angegebenen Instanz und zum angegebenen Objekt gehörenden Dienstfahrten 
        ''' </summary>
        ''' <param name="linkTyp"></param>
        ''' <param name="linkId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetServiceTrips(ByVal linkTyp As DienstfahrtLinkTypen, ByVal linkId As Guid) As IEnumerable(Of ServiceTrip)

        ''' <summary>
        ''' Liefert alle zum angegebenen Termin gehörenden Dienstfahrten
        ''' </summary>
        ''' <param name="meetingId">Id des Terminraumes</param>
        ''' <param name="employmentID">Id der angemeldeten Instanz</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMeetingCalendarServiceTrips(ByVal meetingId As IEnumerable(Of Guid), ByVal employmentId As Guid) As IEnumerable(Of ServiceTrip)

    End Interface

End Namespace
