' Keeps layout edits in memory and writes them to the database in one batch. Added layouts wait in
' a pending-insert set, and edited or soft-deleted ones wait in a changed set. Reads lay both sets
' over rows projected from the layouts table, so pending versions hide stored ones. SaveChanges
' opens a fresh context, copies changed values onto loaded entities, adds the new entities,
' commits, then clears both sets.
Imports System.Data.Entity
Imports Models.Common
Imports HrData = Lorvator.DataModels.HumanResources

Namespace Common
	Public Class LayoutsRepository
		Implements ILayoutsRepository
		Private _contextFactory As Func(Of HrData.Entities)
		Private _changedLayouts As HashSet(Of Layout) = New HashSet(Of Layout)()
		Private _newLayouts As HashSet(Of Layout) = New HashSet(Of Layout)()

		Public Sub New(contextFactory As Func(Of HrData.Entities))
			If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
			_contextFactory = contextFactory
		End Sub

		Public Sub Add(layout As Layout) Implements ILayoutsRepository.Add
			If layout IsNot Nothing AndAlso Not _newLayouts.Contains(layout) Then
				_newLayouts.Add(layout)
			End If
		End Sub

		Public Sub Delete(layout As Layout) Implements ILayoutsRepository.Delete
			If layout IsNot Nothing Then
				' A layout that was never saved is just dropped from both sets, so nothing is
				' written for it. A stored layout is soft-deleted instead by setting IsDeleted and
				' queuing it as changed.
				If _newLayouts.Contains(layout) Then
					_newLayouts.Remove(layout)
					_changedLayouts.Remove(layout)
				Else
					layout.IsDeleted = True
					MarkAsChanged(layout)
				End If
			End If
		End Sub

		Public Sub MarkAsChanged(layout As Layout) Implements ILayoutsRepository.MarkAsChanged
			If layout IsNot Nothing AndAlso Not _changedLayouts.Contains(layout) Then
				_changedLayouts.Add(layout)
			End If
		End Sub

		Public Function GetLayout(layoutUID As Guid) As Layout Implements ILayoutsRepository.GetLayout
			' Pending copies are checked before the database so callers see unsaved edits; the
			' changed set wins if a layout is in both sets.
			Dim layout As Layout = _changedLayouts.FirstOrDefault(Function(x) x.LayoutUID = layoutUID)
			If layout Is Nothing Then
				layout = _newLayouts.FirstOrDefault(Function(x) x.LayoutUID = layoutUID)
			End If

			If layout Is Nothing Then
				Using context = _contextFactory.Invoke
					Return (From x In GetLayouts(context) Where x.LayoutUID = layoutUID).FirstOrDefault
				End Using
			Else
				Return layout
			End If
		End Function

		Public Function GetLayouts(programId As Integer, Optional getDeleted As Boolean = False) As IEnumerable(Of Layout) Implements ILayoutsRepository.GetLayouts
			Using context = _contextFactory.Invoke
				context.SetAsReadOnly

				Dim changedLayouts = _changedLayouts.Select(Function(x) x.LayoutUID)
				' Stored rows whose UID is in the changed set are excluded, and the in-memory
				' versions are appended after, so an edited layout appears once with its pending
				' values.
				Dim layouts As New List(Of Layout)((From x In GetLayouts(context) Where x.ProgramId = programId AndAlso (Not changedLayouts.Contains(x.LayoutUID)) AndAlso (getDeleted OrElse Not x.IsDeleted)))
				' Union keeps a layout that is both added and marked changed from being returned
				' twice.
				Dim newLayouts = _newLayouts.Union(_changedLayouts).Where(Function(x) (getDeleted OrElse Not x.IsDeleted) AndAlso x.ProgramId = programId)

				layouts.AddRange(newLayouts)

				Return layouts

			End Using

		End Function

		''' <summary>
		''' Returns an unexecuted query, so it only runs while the given context is still open.
		''' </summary>
		Public Function GetLayouts(context As HrData.Entities) As IQueryable(Of Layout)
			Return From x In context.LayoutsSet
				   Select New Layout With {
					   .IsDeleted = x.Storno,
					   .LayoutUID = x.LayoutUID,
					   .LayoutValue = x.Layout,
					   .Name = x.Bezeichnung,
					   .ProgramId = x.ProgId
				   }
		End Function

		Public Sub ClearChanges() Implements ILayoutsRepository.ClearChanges
			_changedLayouts.Clear()
			_newLayouts.Clear()
		End Sub

		Public Sub SaveChanges() Implements ILayoutsRepository.SaveChanges
			If _changedLayouts.Count > 0 OrElse _newLayouts.Count > 0 Then
				Using context = _contextFactory.Invoke
					context.Database.Connection.Open()
					SaveChanges(context)
					' Commit comes before ClearChanges, so if saving throws, the pending sets
					' remain for another attempt.
					context.SaveChanges
					ClearChanges
				End Using
			End If
		End Sub

		Public Sub SaveChanges(context As HrData.Entities)
			If _changedLayouts.Count > 0 Then SaveChangedLayouts(context)
			If _newLayouts.Count > 0 Then SaveNewLayouts(context)
		End Sub

		Private Sub SaveChangedLayouts(context As HrData.Entities)
			Dim changedLayouts = _changedLayouts.Select(Function(x) x.LayoutUID)
			' One query loads the stored entities for all changed UIDs; a changed layout with no
			' stored row fails TryGetValue and is skipped.
			Dim removedChangedLayouts = context.LayoutsSet.Where(Function(x) changedLayouts.Contains(x.LayoutUID)).ToDictionary(
				Function(x) x.LayoutUID,
				Function(x) x)

			Dim current As HrData.Layouts = Nothing
			For Each layout In _changedLayouts
				If removedChangedLayouts.TryGetValue(layout.LayoutUID, current) Then
					current.Bezeichnung = layout.Name
					current.Layout = layout.LayoutValue
					current.LayoutUID = layout.LayoutUID
					current.ProgId = layout.ProgramId
					current.Storno = layout.IsDeleted
				End If
			Next
		End Sub

		Private Sub SaveNewLayouts(context As HrData.Entities)
			' The projection is lazy and only runs when AddRange enumerates it.
			Dim newLayouts = _newLayouts.Select(Function(x) New HrData.Layouts() With {
					.Bezeichnung = x.Name,
					.Layout = x.LayoutValue,
					.LayoutUID = x.LayoutUID,
					.ProgId = x.ProgramId,
					.Storno = x.IsDeleted
				})
			context.LayoutsSet.AddRange(newLayouts)
		End Sub

	End Class
End Namespace
