' Fills in display details on task folders from human-resources lookup tables: names for
' categories and groups, and name, colour and sort id for departments and factories. Each method
' loads only the rows whose ids it is given in one query, keys them by id in a dictionary, and
' then writes the values onto each folder passed in. The caller supplies both the id set and the
' matching folders, and must pass an open context.
Imports DynamicInterfaceProxy
Imports System.CodeDom.Compiler
Imports Models.TaskManagement
Imports Services.TaskManagement
Imports Models
Imports Services
Imports StringMethods.Publics
Imports ExtensionMethods.CollectionExtensions
Imports System.Data.Entity
Imports System.Collections.Concurrent
Namespace TaskManagement
Partial Public Class FoldersRepository
	Implements ITaskFoldersRepository, IDataComponent
#Region "Tree Builder Methods"
	''' <summary>
	''' Every folder passed in must have a CategoryUID, because reading .Value on an empty nullable
	''' throws InvalidOperationException.
	''' </summary>
	Private Sub SetCategories(ByVal context As Lorvator.DataModels.HumanResources.Entities, ByVal categoryIds As IEnumerable(Of Guid), ByVal projectsWithCategories As IEnumerable(Of TaskFolder))
		Dim categoryNames As Dictionary(Of Guid, String) = (From category In context.KategorienSet
															Where categoryIds.Contains(category.KategorieUID)
															Select category.KategorieUID, category.Bezeichnung).ToDictionary(Function(x) x.KategorieUID, Function(x) x.Bezeichnung)
		For Each project In projectsWithCategories
			' VB copies a property passed ByRef back after the call, so a folder whose category is
			' not in the lookup gets CategoryName set to Nothing, not left unchanged.
			categoryNames.TryGetValue(project.CategoryUID.Value, project.CategoryName)
		Next
	End Sub
	Private Sub SetGroups(ByVal context As Lorvator.DataModels.HumanResources.Entities, ByVal groupIds As IEnumerable(Of Guid), ByVal projectsWithGroups As IEnumerable(Of TaskFolder))
		Dim groupNames As Dictionary(Of Guid, String) = (From group In context.GruppenSet
														 Where groupIds.Contains(group.GruppeUID)
														 Select group.GruppeUID, group.Bezeichnung).ToDictionary(Function(x) x.GruppeUID, Function(x) x.Bezeichnung)
		For Each project In projectsWithGroups
			' As with categories, a group id not found here sets GroupName to Nothing.
			groupNames.TryGetValue(project.GroupUID.Value, project.GroupName)
		Next
	End Sub
	Private Sub SetDepartments(ByVal context As Lorvator.DataModels.HumanResources.Entities, ByVal departmentIds As IEnumerable(Of Guid), ByVal projectsWithDepartments As IEnumerable(Of TaskFolder))
		Dim departmentDetails = (From department In context.FST_AbteilungenSet
								 Where departmentIds.Contains(department.AbteilungUID)
								 Select department.AbteilungUID, department.Farbe, department.Bezeichnung, department.SortId).ToDictionary(Function(x) x.AbteilungUID, Function(x) x)
		For Each project In projectsWithDepartments
			' Unlike categories and groups, the indexer throws KeyNotFoundException if the
			' folder's department was not among the loaded rows, so departmentIds must cover every
			' folder's DepartmentUID.
			Dim details = departmentDetails(project.DepartmentUID.Value)
			project.DepartmentColor = details.Farbe
			project.DepartmentName = details.Bezeichnung
			project.DepartmentSortId = details.SortId
		Next
	End Sub
	Private Sub SetFactories(ByVal context As Lorvator.DataModels.HumanResources.Entities, ByVal factoryIds As IEnumerable(Of Guid), ByVal projectsWithFactories As IEnumerable(Of TaskFolder))
		Dim factoryDetails = (From factory In context.FST_BetriebeSet
							  Where factoryIds.Contains(factory.BetriebUID)
							  Select factory.BetriebUID, factory.Bezeichnung, factory.SortId, factory.Farbe).ToDictionary(Function(x) x.BetriebUID, Function(x) x)
		For Each project In projectsWithFactories
			' FactoryUID is read directly, without .Value, and a factory that was not loaded
			' throws KeyNotFoundException here.
			Dim details = factoryDetails(project.FactoryUID)
			project.FactoryName = details.Bezeichnung
			project.FactorySortId = details.SortId
			project.FactoryColor = details.Farbe
		Next
	End Sub
#End Region
End Class
End Namespace
