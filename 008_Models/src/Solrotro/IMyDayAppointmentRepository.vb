Namespace Solrotro

    ''' <summary>
    ''' Repository für Zugriff auf Teamworking-Termine
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IMyDayAppointmentRepository

        ''' <summary>
        ''' Liefert die Termine, an denen ein angegebener Mitarbeiter teilnimmt
        ''' </summary>
        ''' <param name="StartDate">Datum von</param>
        ''' <param name="EndDate">Datum bis</param>
        ''' <param name="EmploymentUID">Angemeldeter Mitarbeiter</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMyDayAppointments(ByVal StartDate As Date, ByVal EndDate As Date, ByVal EmploymentUID As Guid) As IEnumerable(Of MyDayAppointment)

    End Interface

End Namespace
