' Reads day info entries and their info types for display, creating a fresh read-only context from
' the injected factory for each public query and opening its connection first. Entries are joined
' to their type and filtered in the database by type and inclusive date range. Info types are
' loaded whole, with all their business and department assignments, and filtered in memory.
Imports Lorvator.DataModels.HumanResources
Imports Models.Plans.DayInfos
Imports System.Data.Entity
Imports System.Linq.Expressions

Namespace Plans.DayInfos
    Partial Public Class DayInfoRepository
        Implements IDayInfoRepository

#Region "Fields"

        ''' <summary>
        ''' Invoked once per public query; each context lives only inside that call's Using block.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
#End Region

#Region "ctor"

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

#End Region


        Public Function GetInfotypes(businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid)) As IList(Of DayInfoType) Implements IDayInfoRepository.GetInfotypes
            Using context = _contextFactory?.Invoke().SetAsReadOnly()
                context.Database.Connection.Open()
                ' The filter is a plain delegate applied after loading. It matches when a type
                ' shares at least one business and, separately, at least one department with the
                ' arguments. A type assigned to (B1, D1) and (B2, D2) still matches a request for
                ' B1 with D2. Empty argument lists match nothing.
                Return GetInfotypes(context, Function(s) s.BusinessIds.Intersect(businessIds).Any() AndAlso s.DepartmentIds.Intersect(departmentIds).Any())
            End Using
        End Function


        Public Function GetDayInfos(typeIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IList(Of DayInfo) Implements IDayInfoRepository.GetDayInfos
            Using context = _contextFactory?.Invoke().SetAsReadOnly()
                context.Database.Connection.Open()
                ' Because the predicate is an expression, Entity Framework translates it into SQL,
                ' including the Contains over typeIds. Both interval bounds are inclusive, and an
                ' empty typeIds yields an empty list.
                Return GetDayInfos(context, Function(s) typeIds.Contains(s.InfotypeId) AndAlso
                                                        s.Day >= intervalStart AndAlso
                                                        s.Day <= intervalEnd)
            End Using
        End Function

        ''' <summary>
        ''' The inner join drops entries whose type UID has no matching type. The caller's predicate
        ''' is written against the projected DayInfo, so it can test type fields as well as entry
        ''' fields.
        ''' </summary>
        Private Function GetDayInfos(context As Entities, query As Expression(Of Func(Of DayInfo, Boolean))) As IList(Of DayInfo)
            Return context.Info_EinträgeSet.Join(context.FST_InfotypenSet,
                                                 Function(info) info.InfotypUID,
                                                 Function(type) type.InfotypUID,
                                                Function(info, type) New DayInfo With {.Day = info.Datum,
                                                                                        .Id = info.InfoID,
                                                                                        .InfotypeColor = type.Farbe,
                                                                                        .InfotypeId = type.InfotypUID,
                                                                                        .InfotypeName = type.Bezeichnung,
                                                                                        .InfotypeSortId = type.SortId,
                                                                                        .Note = info.Notiz,
                                                                                        .Value = info.Wert}).
                                                                                            Where(query).ToList()
        End Function

        ''' <summary>
        ''' The info types that are not cancelled, with the businesses and departments they are
        ''' assigned to; the filter runs in memory on the assembled types.
        ''' </summary>
        Private Function GetInfotypes(context As Entities, filter As Func(Of DayInfoType, Boolean)) As IList(Of DayInfoType)
            ' Grouping every assignment by type UID once lets each type take its business and
            ' department ids without further queries. A type with no assignments gets empty
            ' arrays, because a lookup returns an empty sequence for a missing key.
            Dim assignments = context.FST_InfotypenZuordnungenSet.ToList().ToLookup(Function(x) x.InfotypUID)
            Return context.FST_InfotypenSet.Where(Function(x) Not x.Storno).ToList().
                Select(Function(x) New DayInfoType With {.InfotypeId = x.InfotypUID,
                                                         .InfotypeName = x.Bezeichnung,
                                                         .InfotypeColor = x.Farbe,
                                                         .InfotypeSortId = x.SortId,
                                                         .BusinessIds = assignments(x.InfotypUID).Select(Function(a) a.BetriebUID).ToArray(),
                                                         .DepartmentIds = assignments(x.InfotypUID).Select(Function(a) a.AbteilungUID).ToArray()}).
                Where(filter).ToList()
        End Function

        Public Sub ClearChanges() Implements IDayInfoRepository.ClearChanges

        End Sub
        Public Sub SaveChanges(context As Entities)

        End Sub

        Public Sub SaveChanges() Implements IDayInfoRepository.SaveChanges

        End Sub
    End Class
End Namespace
