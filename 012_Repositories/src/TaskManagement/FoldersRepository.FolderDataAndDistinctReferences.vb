' Gives folder id, name and integer color a small holder, and gives the nested ProjectReferences a
' way to produce a copy of its id and folder collections with duplicates removed.
Imports System.Runtime.CompilerServices
Imports Lorvator.DataModels.HumanResources
Imports Models.DataModelExtensions
Imports Models.HumanResources
Imports Models.TaskManagement
Imports ViewModels.DataViewModelExtensions
Namespace TaskManagement
Partial Public Class FoldersRepository
    Implements ITaskFoldersRepository, IDataComponent

#Region "Classes"

    ''' <summary>
    ''' Only carries values; a new instance holds the type defaults (empty Guid, Nothing name, color
    ''' 0) until set.
    ''' </summary>
    Public Class FolderData
        Public Property Id As Guid
        Public Property Name As String
        Public Property Color As Integer
    End Class

#End Region

#Region "Methods"

    Partial Private Class ProjectReferences
        ''' <summary>
        ''' Builds a new ProjectReferences and leaves this one unchanged. Every source collection
        ''' must be non-null, since Distinct throws on Nothing, while an empty collection simply
        ''' gives an empty set.
        ''' </summary>
        Public Function GetDistinctReferences() As ProjectReferences
            ' Ids collapse by value, so {a, a, b} becomes {a, b}. Folders collapse by TaskFolder's
            ' own equality, so two instances holding the same data both stay unless TaskFolder
            ' overrides Equals.
            Return New ProjectReferences With {
                .employmentIds = New HashSet(Of Guid)(employmentIds.Distinct),
                .categoryIds = New HashSet(Of Guid)(categoryIds.Distinct),
                .departmentIds = New HashSet(Of Guid)(departmentIds.Distinct),
                .factoryIds = New HashSet(Of Guid)(factoryIds.Distinct),
                .groupIds = New HashSet(Of Guid)(groupIds.Distinct),
                .contextIds = New HashSet(Of Guid)(contextIds.Distinct),
                .symbolIds = New HashSet(Of Guid)(symbolIds.Distinct),
                .parentIds = New HashSet(Of Guid)(parentIds.Distinct),
                .projectsWithOwners = New HashSet(Of TaskFolder)(projectsWithOwners.Distinct),
                .projectsWithCreators = New HashSet(Of TaskFolder)(projectsWithCreators.Distinct),
                .projectsWithCategories = New HashSet(Of TaskFolder)(projectsWithCategories.Distinct),
                .projectsWithFactories = New HashSet(Of TaskFolder)(projectsWithFactories.Distinct),
                .projectsWithGroups = New HashSet(Of TaskFolder)(projectsWithGroups.Distinct),
                .projectsWithDepartments = New HashSet(Of TaskFolder)(projectsWithDepartments.Distinct),
                .projectsWithContexts = New HashSet(Of TaskFolder)(projectsWithContexts.Distinct),
                .projectsWithSymbols = New HashSet(Of TaskFolder)(projectsWithSymbols.Distinct),
                .projectsWithParents = New HashSet(Of TaskFolder)(projectsWithParents.Distinct)
                }
        End Function
    End Class

#End Region

End Class
End Namespace
