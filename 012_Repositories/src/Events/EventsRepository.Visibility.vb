' Builds an Entity Framework predicate that decides which events an employment may see. Three
' alternatives are OR-ed: company-wide events, private events the employment created, and
' editor-restricted events it edits. The result is then AND-ed with an optional business and
' department filter over the event's visibility link rows. The predicate embeds subqueries built
' from the given context, so it belongs in queries over that same context, and nothing runs until
' the caller executes the composed query.
Imports System.Linq.Expressions
Imports ExtensionMethods
Imports HumanResourcesEnums.Events
Imports Models.Events
Imports Lorvator.DataModels.HumanResources
Imports Repositories.Enums

Namespace Events
    Partial Public Class EventsRepository

        Partial Private Class EventSearchQueries
            Public Shared Function GetEventVisibilityQuery(context As Entities,
                                                    parameters As VisibilityQueryParameters) As Expression(Of Func(Of Lorvator.DataModels.HumanResources.Events, Boolean))
                ' Callers get Nothing instead of a predicate here, so they must handle the missing
                ' filter themselves.
                If parameters Is Nothing Then
                    Return Nothing
                End If

                ' Keeps only visibility rows linked to events. Each row may carry a business id
                ' and a department id, and one event can have several rows.
                Dim visibilitiesQuery = From visibility In context.SichtbarkeitenSet
                                        Where visibility.LinkTyp = HumanResourcesEnums.SichtbarkeitLinkTypen.Events
                                        Select New With {.EventId = visibility.LinkUID,
                                                         .BusinessId = visibility.BetriebUID,
                                                         .DepartmentId = visibility.AbteilungUID}

                ' Keeps only the requesting employment's editor rows, so the private and editors
                ' branches match only events this employment is attached to.
                Dim editorsQuery = From editor In context.EventbearbeiterSet
                                   Where editor.BeschäftigungUID = parameters.EmploymentId
                                   Select New With {.EventId = editor.EventUID,
                                                    .EditorFunction = CType(editor.Funktion, Bearbeiterfunktionen)}

                ' Eventsichtbarkeit liegt bei der Firma
                Dim companyEventsQuery As Expression(Of Func(Of Lorvator.DataModels.HumanResources.Events, Boolean)) =
                    Function(ev) CType(ev.Sichtbarkeitsberechtigung, EventVisibilities) = EventVisibilities.Company

                ' Eventsichtbarkeit liegt beim Eventersteller
                Dim privateEventsQuery As Expression(Of Func(Of Lorvator.DataModels.HumanResources.Events, Boolean)) =
                    Function(ev) CType(ev.Sichtbarkeitsberechtigung, EventVisibilities) = EventVisibilities.Private AndAlso
                                 editorsQuery.Where(Function(s) s.EventId = ev.EventUID AndAlso
                                                                s.EditorFunction = Bearbeiterfunktionen.Creator).Any()

                ' Any editor role is enough here, unlike the private branch, which requires the
                ' creator role.
                Dim editorsEventsQuery As Expression(Of Func(Of Lorvator.DataModels.HumanResources.Events, Boolean)) =
                    Function(ev) CType(ev.Sichtbarkeitsberechtigung, EventVisibilities) = EventVisibilities.Editors AndAlso
                                 editorsQuery.Where(Function(s) s.EventId = ev.EventUID).Any()

                ' With no business ids, the business test is skipped entirely rather than matching
                ' nothing. The same holds for departments below.
                Dim hasBusinesses = parameters.BusinessIds IsNot Nothing AndAlso parameters.BusinessIds.Count > 0
                ' Guid.Empty is always added, so visibility rows storing it pass any business
                ' filter. For example, BusinessIds {B1} gives {B1, Guid.Empty}.
                Dim businessFilterIds = (If(hasBusinesses, parameters.BusinessIds, New Guid() {})).Union({Guid.Empty})

                Dim hasDepartments = parameters.DepartmentIds IsNot Nothing AndAlso parameters.DepartmentIds.Count > 0
                Dim departmentFilterIds = (If(hasDepartments, parameters.DepartmentIds, New Guid() {})).Union({Guid.Empty})

                ' Sichtbarkeitsquery für Events; Contains rather than Intersect, which MySQL's EF provider
                ' does not translate.
                Dim businessesAndDepartmentsQuery As Expression(Of Func(Of Lorvator.DataModels.HumanResources.Events, Boolean)) =
                    Function(ev) (Not hasBusinesses OrElse
                                  (hasBusinesses AndAlso
                                   visibilitiesQuery.Where(Function(vis) vis.EventId = ev.EventUID) _
                                                    .Any(Function(s) businessFilterIds.Contains(s.BusinessId)))) AndAlso
                                 (Not hasDepartments OrElse
                                  visibilitiesQuery.Where(Function(vis) vis.EventId = ev.EventUID) _
                                                   .Any(Function(s) departmentFilterIds.Contains(s.DepartmentId)))

                ' Chained calls apply left to right, giving (company OR private OR editors) AND
                ' the location filter, so the business and department restriction narrows all
                ' three branches. When a filter is active, an event with no visibility rows fails
                ' it.
                Return companyEventsQuery _
                    .OrElse(privateEventsQuery) _
                    .OrElse(editorsEventsQuery) _
                    .AndAlso(businessesAndDepartmentsQuery)

            End Function

        End Class

    End Class

End Namespace
