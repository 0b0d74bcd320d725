Imports Lorvator.DataModels.HumanResources
Imports Models.Wishes

Namespace Wishes

    ''' <summary>
    ''' The employments a wish book lists: those of the businesses and departments that are in
    ''' employment (status 2) or on trial (status 4) on the day, as Employees.EmploymentsRepository
    ''' picks them, and, when asked, those of the same businesses and departments that hold a wish
    ''' on that day.
    ''' </summary>
    Public Class EmploymentsRepository
        Implements IEmploymentsRepository

        Private ReadOnly _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Function GetEmployments(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), day As Date, includeEmploymentsWithWishes As Boolean) As IList(Of Employment) Implements IEmploymentsRepository.GetEmployments
            ' A Nothing or empty business or department list returns an empty list without opening
            ' a context. Since an employment must match one of each, both lists need at least one
            ' entry.
            If businesses Is Nothing OrElse Not businesses.Any() OrElse departments Is Nothing OrElse Not departments.Any() Then Return New List(Of Employment)
            ' Copied to lists so Entity Framework can translate Contains into an SQL IN.
            Dim businessIds = businesses.ToList(), departmentIds = departments.ToList()
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' Each status has its own window: Aktiv uses Von and Bis, Probezeit uses ProbeVon
                ' and ProbeBis. A missing bound is open and both bounds are inclusive. Example: an
                ' Aktiv employment with Von equal to day and no Bis is listed. A Probezeit
                ' employment whose ProbeBis is the day before is not listed, unless
                ' includeEmploymentsWithWishes is set and a wish with Datum equal to day exists.
                ' Cancelled employments are excluded in every case. A missing home business or
                ' department gives colour -1 and sort id 0.
                Return (From e In context.ADR_BeschäftigungenSet
                        Where businessIds.Contains(e.StammbetriebUID) AndAlso departmentIds.Contains(e.StammabteilungUID) AndAlso Not e.Storno AndAlso
                              ((e.Status = HumanResourcesEnums.Beschäftigungsstatus.Aktiv AndAlso (e.Von Is Nothing OrElse e.Von.Value <= day) AndAlso (e.Bis Is Nothing OrElse e.Bis.Value >= day)) OrElse
                               (e.Status = HumanResourcesEnums.Beschäftigungsstatus.Probezeit AndAlso (e.ProbeVon Is Nothing OrElse e.ProbeVon.Value <= day) AndAlso (e.ProbeBis Is Nothing OrElse e.ProbeBis.Value >= day)) OrElse
                               (includeEmploymentsWithWishes AndAlso context.ADR_WünscheSet.Any(Function(w) w.BeschäftigungUID = e.BeschäftigungUID AndAlso w.Datum = day)))
                        Order By e.SortId
                        Select New Employment With {
                            .EmploymentUID = e.BeschäftigungUID, .Color = e.Farbe, .SortId = e.SortId,
                            .Nickname = e.ADR.Rufname, .Shortname = e.ADR.Kürzel, .Gender = e.ADR.Geschlecht, .Foto = e.ADR.ADR_Fotos.FotoKlein,
                            .Category = e.Mitarbeiterkategorie,
                            .DefaultBusiness = e.StammbetriebUID, .BusinessName = e.FST_BetriebeStamm.Bezeichnung,
                            .BusinessColor = If(e.FST_BetriebeStamm Is Nothing, -1, e.FST_BetriebeStamm.Farbe),
                            .BusinessSortId = If(e.FST_BetriebeStamm Is Nothing, 0, e.FST_BetriebeStamm.SortId),
                            .DefaultDepartment = e.StammabteilungUID, .DepartmentName = e.FST_AbteilungenStamm.Bezeichnung,
                            .DepartmentColor = If(e.FST_AbteilungenStamm Is Nothing, -1, e.FST_AbteilungenStamm.Farbe),
                            .DepartmentSortId = If(e.FST_AbteilungenStamm Is Nothing, 0, e.FST_AbteilungenStamm.SortId)}).ToList()
            End Using
        End Function

    End Class

End Namespace
