Imports System.Data.Common
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Models
Imports Models.MeetingManagement
Imports Lorvator.DataModels.HumanResources
Imports Utilities

Namespace MeetingManagement
	''' <summary>
	''' Keeps added and deleted meeting-task links in memory until SaveChanges; reads merge them
	''' with the stored rows.
	''' </summary>
	<RepositoryComponent>
	Public Class MeetingTasksRepository
		Implements IMeetingTasksRepository, IDataComponent

#Region "Fields"

		Private _contextFactory As Func(Of Entities)
		''' <summary>
		''' Holds only AssignmentUID values of stored links; a link still pending in _newAssignments
		''' is removed from there instead.
		''' </summary>
		Private _deletedAssignments As New HashSet(Of Guid)
		Private _newAssignments As New HashSet(Of MeetingTask)

#End Region

#Region "Constructors"

		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			End If
			Me._contextFactory = contextFactory
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Only stages the removals; rows are deleted when the context is saved. The HashSet
		''' Contains is turned into an IN filter in the query.
		''' </summary>
		Private Sub SaveDeletedAssignments(context As Entities)
			context.TerminTasksSet.RemoveRange(
				context.TerminTasksSet.Where(Function(x) _deletedAssignments.Contains(x.ZuordnungUID))
			)
		End Sub

		Private Sub SaveNewAssignments(context As Entities)
			' Neuer Nebeneintrag
			Dim assignments = _newAssignments.Select(Function(x) New Lorvator.DataModels.HumanResources.TerminTasks With {
				  .TaskUID = x.TaskUID, .TerminUID = x.MeetingUID, .ZuordnungUID = x.AssignmentUID
			  })
			context.TerminTasksSet.AddRange(assignments)
		End Sub

		''' <summary>
		''' Fügt diesem Repository einen neuen Nebeneintrag hinzu.
		''' </summary>
		''' <param name="assignment">Nebeneintrag.</param>
		Public Sub Add(assignment As MeetingTask) Implements IMeetingTasksRepository.Add
			If assignment Is Nothing Then Return
			If Not _newAssignments.Contains(assignment) Then
				_newAssignments.Add(assignment)
			End If
		End Sub

		''' <summary>
		''' Löscht einen Nebeneintrag.
		''' </summary>
		''' <param name="assignment">Nebeneintrag</param>
		Public Sub Delete(assignment As MeetingTask) Implements IMeetingTasksRepository.Delete
			If assignment Is Nothing Then Return

			' A link that was never stored is simply dropped, so no delete is sent for it.
			If _newAssignments.Contains(assignment) Then
				_newAssignments.Remove(assignment)
				Return
			End If

			If Not _deletedAssignments.Contains(assignment.AssignmentUID) Then
				_deletedAssignments.Add(assignment.AssignmentUID)
			End If
		End Sub

		''' <summary>
		''' Liefert einen Nebeneintrag über den Primärschlüssel.
		''' </summary>
		''' <param name="id">Primärschlüssel.</param>
		''' <returns>Nebeneintrag oder Nothing, falls kein Eintrag zum Primärschlüssel existiert.</returns>
		Public Function GetAssignment(id As Guid) As MeetingTask Implements IMeetingTasksRepository.GetAssignment
			' Pending additions are searched first; the store is queried only when none matches.
			Dim result = _newAssignments.FirstOrDefault(Function(x) x.AssignmentUID = id)
			If result Is Nothing Then
				Using context = _contextFactory.Invoke()
					result = GetAssignments(context).FirstOrDefault(Function(x) x.AssignmentUID = id AndAlso Not _deletedAssignments.Contains(x.AssignmentUID))
				End Using
			End If
			Return result
		End Function

		''' <summary>
		''' Liefert alle Nebeneinträge eines Termins.
		''' </summary>
		''' <param name="meetingId">ID des Termin.</param>
		''' <returns>Nebeneinträge des Termins.</returns>
		Public Function GetAssignments(meetingId As Guid) As IEnumerable(Of MeetingTask) Implements IMeetingTasksRepository.GetAssignments
			Dim result As IEnumerable(Of MeetingTask)

			Using context = _contextFactory.Invoke()
				context.SetAsReadOnly
				' Stored links marked for deletion are hidden. ToList runs the query while the
				' context is still open.
				Dim databaseResult = (From x In GetAssignments(context)
														Where x.MeetingUID = meetingId _
														AndAlso Not _deletedAssignments.Contains(x.AssignmentUID)).ToList
				Dim newEntries = (From x In _newAssignments
												 Where x.MeetingUID = meetingId).ToList
				' newEntries is copied now, so later changes to _newAssignments do not affect the
				' result. Union drops duplicates by MeetingTask equality.
				result = databaseResult.Union(newEntries)
			End Using

			Return result
		End Function

		''' <summary>
		''' Liefert einen Nebeneintrag über die Aufgabe.
		''' </summary>
		''' <param name="taskId">ID der Aufgabe.</param>
		''' <returns>Nebeneintrag oder Nothing, falls kein Eintrag zum Primärschlüssel existiert.</returns>
		Public Function GetTaskAssignment(taskId As Guid) As MeetingTask Implements IMeetingTasksRepository.GetTaskAssignment
			Dim result = _newAssignments.FirstOrDefault(Function(x) x.TaskUID = taskId)
			If result Is Nothing Then
				Using context = _contextFactory.Invoke()
					result = GetAssignments(context).FirstOrDefault(Function(x) x.TaskUID = taskId AndAlso Not _deletedAssignments.Contains(x.AssignmentUID))
				End Using
			End If
			Return result
		End Function

		''' <summary>
		''' Löscht alle neuen oder gelöschten Einträge.
		''' </summary>
		Public Sub ClearChanges() Implements IMeetingTasksRepository.ClearChanges, IRepository.ClearChanges
			_deletedAssignments.Clear()
			_newAssignments.Clear()
		End Sub

		''' <summary>
		''' Schreibt alle neuen oder gelöschten Einträge.
		''' </summary>
		Public Sub SaveChanges() Implements IMeetingTasksRepository.SaveChanges, IRepository.SaveChanges
			Using context = _contextFactory.Invoke()
				' ClearChanges runs only after the last save succeeds, so a failed save keeps the
				' pending changes for another try.
				context.SaveChanges()
				SaveChanges(context)
				context.SaveChanges()
				ClearChanges()
			End Using
		End Sub

		Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
			SaveChanges(context.EntitiesContext)
		End Sub

		''' <summary>
		''' Stages changes without saving. The caller must call context.SaveChanges and then
		''' ClearChanges.
		''' </summary>
		Public Sub SaveChanges(context As Entities)
			If _deletedAssignments.Count > 0 Then SaveDeletedAssignments(context)
			If _newAssignments.Count > 0 Then SaveNewAssignments(context)
		End Sub

		''' <summary>
		''' Projects into MeetingTask rather than entities, so results are not tracked. Enumerate
		''' them before the context is disposed.
		''' </summary>
		Public Function GetAssignments(context As Entities) As IQueryable(Of MeetingTask)
			Return From assignment In context.TerminTasksSet
				   Select New MeetingTask() With {
			 .AssignmentUID = assignment.ZuordnungUID, .TaskUID = assignment.TaskUID, .MeetingUID = assignment.TerminUID
			 }
		End Function

#End Region

	End Class
End Namespace
