' Builds a predicate that limits which task folders an employment may see, and defines a holder of
' ID sets and folder sets grouped by reference kind. GetVisibilitiesQuery reads the employment's
' home factory and department, then combines two visibility queries into one expression that is
' evaluated per folder. ProjectReferences has no logic of its own; its HashSets discard duplicate
' IDs and folders as they are added.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.TaskManagement

Namespace TaskManagement

    Partial Public Class FoldersRepository
        Implements ITaskFoldersRepository, IDataComponent


        Partial Private Class GetEmploymentTaskFolderQuery
            ''' <summary>
            ''' Returns an expression rather than a result, so callers can compose it into a larger
            ''' TaskFolder query; both subqueries stay IQueryable inside it.
            ''' </summary>
            Private Shared Function GetVisibilitiesQuery(ByVal context As Entities, ByVal employmentId As Guid) As Expression(Of Func(Of TaskFolder, Boolean))

                ' FirstOrDefault runs at once, so the employment is loaded before the expression
                ' exists, and its home factory and department IDs are captured into the second
                ' query.
                Dim employment = context.ADR_BeschäftigungenSet.FirstOrDefault(Function(s) s.BeschäftigungUID = employmentId)
                ' Any folder whose ProjectUID appears among AufgabenOrdner entries is restricted; all
                ' other folders stay visible.
                Dim restrictedFoldersQuery = context.SichtbarkeitenSet.Where(Function(visibility) visibility.LinkTyp = HumanResourcesEnums.SichtbarkeitLinkTypen.AufgabenOrdner).Select(Function(visibility) visibility.LinkUID)
                ' Guid.Empty on BetriebUID or AbteilungUID acts as a wildcard, so a row with an
                ' empty factory and this employment's home department matches.
                Dim visiblePersonalQuery = (From visibility In context.SichtbarkeitenSet
                                            Where visibility.LinkTyp = HumanResourcesEnums.SichtbarkeitLinkTypen.AufgabenOrdner AndAlso (visibility.BetriebUID = Guid.Empty OrElse visibility.BetriebUID = employment.StammbetriebUID) AndAlso (visibility.AbteilungUID = Guid.Empty OrElse visibility.AbteilungUID = employment.StammabteilungUID)
                                            Select visibility.LinkUID)


                ' A folder whose only visibility row names another factory counts as restricted
                ' but is absent from the matching list, so it evaluates to False and is hidden.
                Return Function(s) If(restrictedFoldersQuery.Where(Function(pid) pid = s.ProjectUID).Any(), visiblePersonalQuery.Contains(s.ProjectUID), True)
            End Function
        End Class

        Partial Private Class ProjectReferences


            ''' <summary>
            ''' Each set starts empty, so callers can add to any of them without a null check.
            ''' </summary>
            Public Property employmentIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Public Property categoryIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Public Property groupIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Public Property factoryIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Public Property departmentIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Public Property contextIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Public Property symbolIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Public Property parentIds As HashSet(Of Guid) = New HashSet(Of Guid)


            Public Property projectsWithCreators As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)
            Public Property projectsWithOwners As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)
            Public Property projectsWithCategories As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)
            Public Property projectsWithGroups As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)
            Public Property projectsWithFactories As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)
            Public Property projectsWithDepartments As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)
            Public Property projectsWithContexts As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)
            Public Property projectsWithSymbols As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)
            Public Property projectsWithParents As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)

        End Class

    End Class

End Namespace
