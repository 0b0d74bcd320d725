' Persists pending folder changes to an Entity Framework context and builds the visibility filter
' for an employment's task folders. Queued deletions become soft deletes through the Storno flag,
' and queued new folder models become FST_Projekte rows. Neither save method calls SaveChanges
' itself. The nested query class ANDs a date-validity predicate with ownership OR'd against three
' visibility predicates. GetFolderData returns each requested folder's name and color, keyed by
' its id.
Imports Models.TaskManagement
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Models

Namespace TaskManagement

	Partial Public Class FoldersRepository
		Implements ITaskFoldersRepository, IDataComponent

		Private Sub SaveDeletedProjects(context As Entities)
			' Contains on the in-memory ID list becomes an IN filter, and matching rows are only
			' flagged, not removed.
			Dim projectsToDelete = context _
				.FST_ProjekteSet _
				.Where(Function(s) _deletedProjects.Contains(s.ProjektUID))

			For Each projekt As FST_Projekte In projectsToDelete
				projekt.Storno = True
			Next
		End Sub

		Private Sub SaveNewProjects(context As Entities)
			Dim projects = _newProjects _
				.Select(Function(x) New FST_Projekte With {
					.AbteilungUID = x.DepartmentUID,
					.BetriebUID = If(x.FactoryUID <> Guid.Empty, x.FactoryUID, New Guid?),
					.Bezeichnung = x.Groupable_Name,
					.Farbe = x.Groupable_Color,
					.IdPrefix = x.IdPrefix,
					.IdSuffix = x.IdSuffix,
					.ParentProjektUID = If(x.ParentUID <> Guid.Empty, x.ParentUID, New Guid?),
					.ProjektID = x.Id,
					.ProjektUID = x.ProjectUID,
					.SortId = x.Groupable_Sort,
					.StandardFürEinfache = x.IsDefaultForSimpleTasks,
					.StandardFürInfo = x.IsDefaultForInfoTasks,
					.StandardFürSupport = x.IsDefaultForSupport,
					.StandardKontextUID = x.DefaultContextUID,
					.StatusUID = If(x.StateUID = Guid.Empty, New Guid?, x.StateUID),
					.SymbolUID = x.SymbolUID,
					.ErstellerUID = x.CreatorUID,
					.BesitzerUID = x.OwnerUID,
					.KategorieUID = x.CategoryUID,
					.GruppeUID = x.GroupUID,
					.DokumenteOrdner = x.FolderPrefix,
					.Start = x.ValidFrom,
					.Ende = x.ValidUntil,
					.Standardvorlage = x.DefaultTemplate
				})

			' AddRange enumerates the lazy Select once and only adds rows to the context.
			context.FST_ProjekteSet.AddRange(projects)
		End Sub

		Partial Private Class GetEmploymentTaskFolderQuery

			Public Shared Function GetQuery(context As Entities, employmentId As Guid) _
				As Expression(Of Func(Of TaskFolder, Boolean))

				' The date filter always applies, and any one of the four access conditions is
				' enough.
				Return GetFolderDataQuery().AndAlso(
					GetOwnerQuery(employmentId) _
					.OrElse(GetTeamVisibilitiesQuery(context, employmentId)) _
					.OrElse(GetEmploymentVisibilitiesQuery(context, employmentId)) _
					.OrElse(GetVisibilitiesQuery(context, employmentId)))
			End Function

			Private Shared Function GetFolderDataQuery() As Expression(Of Func(Of TaskFolder, Boolean))
				Dim currentDate = Date.Today

				' Both bounds are inclusive, so a folder whose ValidUntil is today still matches,
				' and a null bound means unbounded.
				Return Function(s) (s.ValidFrom Is Nothing OrElse s.ValidFrom.Value <= currentDate) AndAlso (s.ValidUntil Is Nothing OrElse s.ValidUntil.Value >= currentDate)
			End Function

			Private Shared Function GetOwnerQuery(employmentId As Guid) As Expression(Of Func(Of TaskFolder, Boolean))
				Return Function(s) s.OwnerUID = employmentId
			End Function

		End Class

		Public Shared Function GetFolderData(context As Entities, folderIds As IEnumerable(Of Guid)) _
			As Dictionary(Of Guid, FolderData)

			' Requested IDs with no matching row are simply absent from the dictionary.
			Return (From folder As FST_Projekte In context.FST_ProjekteSet
					Where folderIds.Contains(folder.ProjektUID)
					Select New FolderData With {.Id = folder.ProjektUID, .Color = folder.Farbe, .Name = folder.Bezeichnung}).ToDictionary(Function(x) x.Id, Function(y) y)
		End Function
	End Class
End Namespace
