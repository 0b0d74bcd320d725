Imports Lorvator.DataModels.HumanResources
Imports Models.Common

Namespace Solrotro

    ''' <summary>
    ''' The special days (FST_Sondertage) that are assigned to an employment's home business and
    ''' department, as the calendar shows them.
    ''' </summary>
    <RepositoryComponent>
    Public Class SpecialDaysRepository
        Implements ISpecialDaysRepository

        ''' <summary>
        ''' Each call creates and disposes its own context.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' The active, not cancelled special days from intervalStart to intervalEnd, both days
        ''' included, highest priority first. An unknown employment has no special days.
        ''' </summary>
        Public Function GetSpecialDays(employmentId As Guid, intervalStart As Date, intervalEnd As Date) As IList(Of SpecialDay) Implements ISpecialDaysRepository.GetSpecialDays
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()
                ' Only the employment's home business and department are needed.
                Dim employment = context.ADR_BeschäftigungenSet.Where(Function(x) x.BeschäftigungUID = employmentId).
                    Select(Function(x) New With {x.StammbetriebUID, x.StammabteilungUID}).FirstOrDefault()
                ' An unknown employment yields an empty list, never Nothing.
                If employment Is Nothing Then Return New List(Of SpecialDay)
                Dim businessId = employment.StammbetriebUID, departmentId = employment.StammabteilungUID
                ' Both bounds drop their time of day, and the end moves to the following midnight
                ' so that the whole last day counts. Example: from 3 May 14:00 to 5 May 09:00
                ' covers 3, 4 and 5 May.
                Dim firstDay = intervalStart.Date, lastDay = intervalEnd.Date.AddDays(1)

                ' A day is kept only when a single assignment names both the home business and the
                ' home department; an assignment to the business with another department does not
                ' count. Category and group are left joins. Days are sorted by priority, highest
                ' first, and then by date.
                Return (From day In context.FST_SondertageSet
                        Where day.Aktiv AndAlso Not day.Storno AndAlso day.Datum >= firstDay AndAlso day.Datum < lastDay AndAlso
                              context.FST_SondertageZuordnungenSet.Any(Function(a) a.SondertagUID = day.SondertagUID AndAlso
                                                                           a.BetriebUID = businessId AndAlso a.AbteilungUID = departmentId)
                        From category In context.FST_SondertageKategorienSet.Where(Function(c) c.SondertageKategorieUID = day.SondertageKategorieUID).DefaultIfEmpty()
                        From group In context.FST_SondertageGruppenSet.Where(Function(g) g.SondertageGruppeUID = day.SondertageGruppeUID).DefaultIfEmpty()
                        Order By day.Priorität Descending, day.Datum
                        Select New SpecialDay With {
                            .Id = day.SondertagUID, .Name = day.Bezeichnung, .Day = day.Datum, .Priority = day.Priorität,
                            .CategoryUID = day.SondertageKategorieUID, .CategoryName = category.Bezeichnung,
                            .GroupUID = day.SondertageGruppeUID, .GroupName = group.Bezeichnung,
                            .IsActive = day.Aktiv, .Color = day.Farbe, .Note = day.Bemerkung}).ToList()
            End Using
        End Function

    End Class

End Namespace
