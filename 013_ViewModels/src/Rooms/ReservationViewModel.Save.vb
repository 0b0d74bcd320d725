Namespace Rooms

	Partial Public Class ReservationViewModel

		''' <summary>
		''' Saving needs CanSave (changes and no invalid reservation); the seating plans' diagram
		''' edits are then copied into the repository, and a failure there stops the save.
		''' </summary>
		Private Async Function CheckAndPrepareForSaveAsync() As Task(Of Boolean)
			If Not CanSave Then Return False
			Return Await SeatingPlans.SaveLocalChangesToRepositoryAsync()
		End Function

		''' <summary>
		''' Saves the repository off the calling thread, then the task editor's own data; the
		''' children's change flags are cleared only after the save succeeded.
		''' </summary>
		Private Async Function SaveAsync() As Task
			Try
				IsBusy = True
				Await Task.Run(Sub() _repository.SaveChanges())
				EditTask.SaveChanges()
				ReservationDetails.HasChanges = False
				Notes.HasChanges = False
				SeatingPlans.HasChanges = False
				Tasks.HasChanges = False
			Catch ex As Exception
				_services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorSavingData, ex, NameOf(SaveChangesAsync))
			Finally
				SetIsBusy()
			End Try
		End Function

	End Class

End Namespace
