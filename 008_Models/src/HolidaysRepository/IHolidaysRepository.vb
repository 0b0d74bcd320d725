' Repository for holidays. The one query takes a set of factory ids and a start and end date, and
' returns a single Holidays.HolidaysResult.
Imports System.Collections.Generic
Namespace HolidaysRepository
    ''' <summary>
    ''' Repository für Feiertage
    ''' </summary>
    Public Interface IHolidaysRepository

#Region "Holidays"

        Function GetHolidaysByFactory(ByVal factories As IEnumerable(Of Guid), ByVal startDate As DateTime, ByVal endDate As DateTime) As Holidays.HolidaysResult

#End Region


    End Interface
End Namespace
