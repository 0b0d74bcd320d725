' ShiftsRepository reads shift rows and projects them into Shift models, using a read-only context
' per call. Each public method builds a predicate over FST_Schichten and passes it to the shared
' projection method, which runs inside an already open context.
Imports System.Linq.Expressions
Imports Models.Plans
Imports Lorvator.DataModels.HumanResources

Namespace Plans

	Public Class ShiftsRepository
		Implements IShiftsRepository

		Private ReadOnly _contextFactory As Func(Of Entities)

		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then _
				Throw New ArgumentNullException(NameOf(contextFactory))
			_contextFactory = contextFactory
		End Sub

		Public Function GetShift(id As Guid) As Shift Implements IShiftsRepository.GetShift
			' Returns Nothing when no shift has this id.
			Return GetShifts(Function(x) x.SchichtUID = id).FirstOrDefault
		End Function

		Public Function GetCurrentShifts(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As IList(Of Shift) Implements IShiftsRepository.GetCurrentShifts
			Dim shifts As List(Of Shift)
			Using context = _contextFactory()
				context.SetAsReadOnly()
				' Guid.Empty works as a wildcard. An assignment with an empty business id and
				' department D1 matches whenever departments contains D1, whatever businesses
				' holds. IDs stays an unexecuted query and is composed into the shift query below,
				' so it must be used while this context is open.
				Dim IDs = From ass In context.FST_SchichtenZuordnungenSet
									Where ((ass.BetriebUID = Guid.Empty) OrElse businesses.Contains(ass.BetriebUID)) AndAlso
												((ass.AbteilungUID = Guid.Empty) OrElse departments.Contains(ass.AbteilungUID))
									Select ass.SchichtUID
									Distinct
				' Cancelled shifts, where Storno is true, are left out.
				shifts = GetShifts(context, Function(x) IDs.Contains(x.SchichtUID) AndAlso Not x.Storno)
			End Using
			Return shifts
		End Function

		Private Function GetShifts(query As Expression(Of Func(Of FST_Schichten, Boolean))) As List(Of Shift)
			Dim shifts As List(Of Shift)
			Using context = _contextFactory()
				context.SetAsReadOnly()
				shifts = GetShifts(context, query)
			End Using
			Return shifts
		End Function

		Private Shared Function GetShifts(context As Entities, query As Expression(Of Func(Of FST_Schichten, Boolean))) As List(Of Shift)
			' The projection runs inside the query, so only these columns are read. ToList
			' materializes the results before the caller disposes the context.
			Return (From shift In context.FST_SchichtenSet.Where(query)
							Select New Shift With {
								.Color = shift.Farbe,
								.From = shift.Von,
								.Id = shift.SchichtUID,
								.Name = shift.Bezeichnung,
								.Number = shift.SchichtId,
								.Shortname = shift.Kürzel,
								.Until = shift.Bis
							}).ToList
		End Function

	End Class

End Namespace
