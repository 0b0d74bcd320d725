' Reads folder rows that are not cancelled into TaskFolder models, fills in display names for
' contexts, symbols and parent folders, and writes queued folder changes back onto tracked
' entities. GetProjects builds the query that maps rows to folders. SetContexts, SetSymbols and
' SetParentFolders each load the names for a whole set of IDs in one query and then copy them onto
' the matching folders. SaveChanges works through the changed, deleted and new folder lists in
' that order, and ClearChanges empties all three. The parameterless SaveChanges does nothing, so
' writing happens through the overloads that take a context.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity.Migrations
Imports Authentication
Imports Utilities
Imports Models.TaskManagement
Imports Models
Imports LiteDB
Imports DocumentFormat.OpenXml.Drawing
Imports DocumentFormat.OpenXml.Office2010.PowerPoint
Imports Picture = Utilities.Picture

Namespace TaskManagement
    Partial Public Class FoldersRepository
        Implements ITaskFoldersRepository, IDataComponent


#Region "Fields"

#End Region 'Fields


#Region "Private Methods"
        ''' <summary>
        ''' Loads the names for all requested context IDs in one query, keyed by UID, so each folder
        ''' needs only a dictionary lookup. Every folder passed in must have a DefaultContextUID,
        ''' because the loop reads its Value.
        ''' </summary>
        Private Sub SetContexts(context As Entities, contextIds As IEnumerable(Of Guid), projectsWithContexts As IEnumerable(Of TaskFolder))
            Dim contexts = context.TaskKontexteSet _
                                  .Where(Function(con) contextIds.Contains(con.KontextUID)) _
                                  .Select(Function(con) New With {.UID = con.KontextUID, .Name = con.Bezeichnung}) _
                                  .ToDictionary(Function(c) c.UID, Function(c) c.Name)

            For Each project In projectsWithContexts
                ' In VB a property passed ByRef is copied back after the call. TryGetValue returns
                ' the default when the key is missing, so a folder whose context is not found ends
                ' up with DefaultContextName set to Nothing.
                contexts.TryGetValue(project.DefaultContextUID.Value, project.DefaultContextName)
            Next
        End Sub


        ''' <summary>
        ''' Works like SetContexts, but stores the small symbol of each folder's SymbolUID in
        ''' Groupable_Icon. A missing symbol leaves Groupable_Icon as Nothing, and every folder must
        ''' have a SymbolUID value.
        ''' </summary>
        Private Sub SetSymbols(context As Entities, symbolIds As IEnumerable(Of Guid), projectsWithSymbols As IEnumerable(Of TaskFolder))
            Dim symbols = context.SymboleSet _
                                 .Where(Function(symbol) symbolIds.Contains(symbol.SymbolUID)) _
                                 .Select(Function(symbol) New With {.UID = symbol.SymbolUID, .Symbol = symbol.SymbolKlein}) _
                                 .ToDictionary(Function(c) c.UID, Function(c) c.Symbol)

            For Each project In projectsWithSymbols
                symbols.TryGetValue(project.SymbolUID.Value, project.Groupable_Icon)
            Next
        End Sub

        ''' <summary>
        ''' Resolves parent names from folders already in memory first and queries the database only
        ''' for the rest. This saves a round trip when the parents are part of the same loaded set.
        ''' </summary>
        Private Sub SetParentFolders(context As Entities, parentIds As IEnumerable(Of Guid), allProjects As IEnumerable(Of TaskFolder), projectsWithParents As IEnumerable(Of TaskFolder))
            ' ToDictionary throws if allProjects holds the same ProjectUID twice, so each folder
            ' may appear only once.
            Dim parentNamesInMemory = allProjects?.Where(Function(project) parentIds.Contains(project.ProjectUID)).ToDictionary(Function(project) project.ProjectUID, Function(project) project.Groupable_Name)
            ' For example, with parentIds {A, B} and only A among allProjects, only B is looked up
            ' in the database.
            Dim parentIdsToLoad = parentIds.Except(parentNamesInMemory.Select(Function(project) project.Key))
            Dim folders = context.FST_ProjekteSet _
                                 .Where(Function(folder) parentIdsToLoad.Contains(folder.ProjektUID)) _
                                 .ToDictionary(Function(project) project.ProjektUID, Function(project) project.Bezeichnung)

            ' Parents not in memory are read from the database, so each UID comes from one side.
            Dim allFolders = parentNamesInMemory.Union(folders).ToDictionary(Function(c) c.Key, Function(c) c.Value)

            For Each project In projectsWithParents
                ' A parent that is found neither in memory nor in the database leaves
                ' ParentFolderName as Nothing, because the failed lookup's default is copied back.
                allFolders.TryGetValue(project.ParentUID, project.ParentFolderName)
            Next
        End Sub

        ''' <summary>
        ''' Returns an unexecuted query, so callers can add filters before it runs. A null
        ''' BetriebUID or ParentProjektUID becomes Guid.Empty, and SaveChangedProjects turns that
        ''' back into null. The icon is read through the Symbole navigation property here, so
        ''' SetSymbols is not needed for folders loaded this way.
        ''' </summary>
        Private Function GetProjects(context As Entities) As IQueryable(Of TaskFolder)
            Return context.FST_ProjekteSet _
                          .Where(Function(project) Not project.Storno) _
                          .Select(Function(project) New TaskFolder With {
                                      .Groupable_Color = project.Farbe,
                                      .DefaultContextUID = project.StandardKontextUID,
                                      .DefaultTemplate = project.Standardvorlage,
                                      .DepartmentUID = project.AbteilungUID,
                                      .FactoryUID = If(project.BetriebUID, Guid.Empty),
                                      .Id = project.ProjektID,
                                      .IdPrefix = project.IdPrefix,
                                      .IdSuffix = project.IdSuffix,
                                      .IsDefaultForInfoTasks = project.StandardFürInfo,
                                      .IsDefaultForSimpleTasks = project.StandardFürEinfache,
                                      .IsDefaultForSupport = project.StandardFürSupport,
                                      .Groupable_Name = project.Bezeichnung,
                                      .ParentUID = If(project.ParentProjektUID, Guid.Empty),
                                      .OwnerUID = project.BesitzerUID,
                                      .ProjectUID = project.ProjektUID,
                                      .Groupable_Sort = project.SortId,
                                      .StateUID = project.StatusUID,
                                      .Groupable_Icon = project.Symbole.SymbolKlein,
                                      .SymbolUID = project.SymbolUID,
                                      .ValidFrom = project.Start,
                                      .ValidUntil = project.Ende})
        End Function
#End Region 'Private Methods


#Region "Methods"
        ''' <summary>
        ''' Creates a context from the factory, marks it read-only and opens the connection itself.
        ''' Entity Framework then keeps that one connection open for every query the overload runs.
        ''' The context is disposed when the Using block ends.
        ''' </summary>
        Public Function GetEmploymentFolders(employmentId As Guid) As IEnumerable(Of TaskFolder) Implements ITaskFoldersRepository.GetEmploymentFolders
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                context.Database.Connection.Open()
                Return GetEmploymentFolders(context, employmentId)
            End Using
        End Function


        ''' <summary>
        ''' Drops all pending changes, deletions and additions without writing them.
        ''' </summary>
        Public Sub ClearChanges() Implements IRepository.ClearChanges, ITaskFoldersRepository.ClearChanges
            _changedProjects.Clear
            _deletedProjects.Clear
            _newProjects.Clear()
        End Sub

        Public Sub SaveChanges() Implements Models.IRepository.SaveChanges
        End Sub

        ''' <summary>
        ''' Saves through the Entities context that the shared DataComponentContext carries, so the
        ''' writes join that context's unit of work.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Handles updates, then deletions, then inserts. It skips any empty list, so no query runs
        ''' for it.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedProjects.Count > 0 Then
                SaveChangedProjects(context)
            End If

            If _deletedProjects.Count > 0 Then
                SaveDeletedProjects(context)
            End If

            If _newProjects.Count > 0 Then
                SaveNewProjects(context)
            End If
        End Sub
#End Region 'Methods

#Region "Methods - Save"
        ''' <summary>
        ''' Fetches every changed row in one query, keyed by ProjektUID, then copies the model
        ''' fields onto the tracked entities. A folder with no matching row is skipped. The entities
        ''' are only modified here; the method does not persist them.
        ''' </summary>
        Private Sub SaveChangedProjects(context As Entities)
            Dim projectUIDs = (From project In _changedProjects
                               Select project.ProjectUID)

            Dim projects = context.FST_ProjekteSet _
                                  .Where(Function(x) projectUIDs.Contains(x.ProjektUID)) _
                                  .ToDictionary(Function(x) x.ProjektUID, Function(x) x)

            Dim entity As Lorvator.DataModels.HumanResources.FST_Projekte = Nothing

            For Each folder In _changedProjects
                If projects.TryGetValue(folder.ProjectUID, entity) Then
                    With entity
                        .AbteilungUID = folder.DepartmentUID
                        ' Turns Guid.Empty back into a null BetriebUID, the reverse of the mapping
                        ' in GetProjects.
                        .BetriebUID = If(folder.FactoryUID <> Guid.Empty, folder.FactoryUID, CType(Nothing, Guid?))
                        .Bezeichnung = folder.Groupable_Name
                        .Farbe = folder.Groupable_Color
                        .IdPrefix = folder.IdPrefix
                        .IdSuffix = folder.IdSuffix
                        ' Turns Guid.Empty back into a null ParentProjektUID, so a folder without
                        ' a parent is stored with no parent reference.
                        .ParentProjektUID = If(folder.ParentUID <> Guid.Empty, CType(folder.ParentUID, Guid?), Nothing)
                        .ProjektID = folder.Id
                        .ProjektUID = folder.ProjectUID
                        .SortId = folder.Groupable_Sort
                        .StandardFürEinfache = folder.IsDefaultForSimpleTasks
                        .StandardFürInfo = folder.IsDefaultForInfoTasks
                        .StandardFürSupport = folder.IsDefaultForSupport
                        .StandardKontextUID = folder.DefaultContextUID
                        .StatusUID = If(folder.StateUID = Guid.Empty, Nothing, folder.StateUID)
                        .SymbolUID = folder.SymbolUID
                        .ErstellerUID = folder.CreatorUID
                        .BesitzerUID = folder.OwnerUID
                        .KategorieUID = folder.CategoryUID
                        .GruppeUID = folder.GroupUID
                        .DokumenteOrdner = folder.FolderPrefix
                        .Start = folder.ValidFrom
                        .Ende = folder.ValidUntil
                        .Standardvorlage = folder.DefaultTemplate
                    End With
                End If
            Next
        End Sub

#End Region
    End Class
End Namespace
