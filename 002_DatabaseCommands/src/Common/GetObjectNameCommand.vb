Imports Lorvator.DataModels
Imports System.Data.Entity
Imports ViewModels.Common.Commands

Namespace Common
	Public Class GetObjectNameCommand
		Implements IGetObjectNameCommand
#Region " Fields "
		Private _contextFactory As Func(Of HumanResources.Entities)
#End Region
#Region " Constructor "
		''' <summary>
		''' The factory is only stored here and is invoked once per lookup. Rejecting Nothing here
		''' makes a missing factory fail at construction rather than on the first lookup.
		''' </summary>
		Public Sub New(ByVal contextFactory As Func(Of HumanResources.Entities))
			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			Else
				_contextFactory = contextFactory
			End If
		End Sub
#End Region
#Region " Customer Commands "
		''' <summary>
		''' Returns the names of the customer (Kunde)
		''' </summary>
		''' <param name="id">
		''' Represents the id (Kunde.KundeUID) of type System.Nullable(Of System.Guid) for which to find the customer name;
		''' </param>
		Public Function GetCustomerName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetCustomerName
			' This check must come before the query because id.Value throws on an empty Nullable.
			' Callers get Nothing without a database round trip.
			If id Is Nothing Then
				Return Nothing
			Else
				' Each lookup creates and disposes its own context, so no tracked state is shared
				' between calls.
				Using context = _contextFactory.Invoke()
					' Projecting before FirstOrDefault makes the database return only Bezeichnung.
					' The query runs inside the Using block, so the string is read before the
					' context is disposed.
					Return context.KundenSet _
					  .Where(Function(x) x.KundeUID = id.Value) _
					  .Select(Function(x) x.Bezeichnung) _
					  .FirstOrDefault
				End Using
			End If
		End Function
		''' <summary>
		''' Returns the names of the customer project (Kundenprojekt)
		''' </summary>
		''' <param name="id">
		''' Represents the id (Kundenprojekt.KundenprojektUID) of type System.Nullable(Of System.Guid) for which to find the project name;
		''' </param>
		Public Function GetCustomerProjectName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetCustomerProjectName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Return context.KundenprojekteSet _
					  .Where(Function(x) x.KundenprojektUID = id.Value) _
					  .Select(Function(x) x.Bezeichnung) _
					  .FirstOrDefault
				End Using
			End If
		End Function
#End Region
#Region " Event Commands "
		''' <summary>
		''' Returns the name of the event (Event)
		''' </summary>
		''' <param name="id">
		''' Represents the id (Event.EventUID) of type System.Nullable(Of System.Guid) for which to find the event name;
		''' </param>
		Public Function GetEventName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetEventName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Return context.EventsSet _
					  .Where(Function(x) x.EventUID = id.Value) _
					  .Select(Function(x) x.Bezeichnung) _
					  .FirstOrDefault
				End Using
			End If
		End Function
#End Region
#Region " Meeting Commands "
		''' <summary>
		''' Returns the subject of the meeting (Termin)
		''' </summary>
		''' <param name="id">
		''' Represents the id (Termin.TerminUID) of type System.Nullable(Of System.Guid) for which to find the meeting subject name;
		''' </param>
		''' <remarks>If not found, the return value will be nothing</remarks>
		Public Function GetMeetingName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetMeetingName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					' Meetings expose Titel instead of Bezeichnung, so the subject is returned as
					' the name.
					Return context.TermineSet _
					  .Where(Function(x) x.TerminUID = id.Value) _
					  .Select(Function(x) x.Titel) _
					  .FirstOrDefault
				End Using
			End If
		End Function
#End Region
#Region " Task Commands "
		''' <summary>
		''' Returns the title of the task (Task)
		''' </summary>
		''' <param name="id">
		''' Represents the id (Task.TaskUID) of type System.Nullable(Of System.Guid) for which to find the task title;
		''' </param>
		Public Function GetTaskName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetTaskName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					' Tasks also expose Titel instead of Bezeichnung.
					Return context.TasksSet _
					  .Where(Function(x) x.TaskUID = id.Value) _
					  .Select(Function(x) x.Titel) _
					  .FirstOrDefault
				End Using
			End If
		End Function
#End Region
#Region " Employee Commands "
		''' <summary>
		''' Returns the abbreviated form of the name of the employee = Kürzel (ADR_Beschäftigungen)
		''' </summary>
		''' <param name="employmentId">
		''' Represents the id (ADR_Beschäftigungen.BeschäftigungUID) of type System.Nullable(Of System.Guid) for  which to find the employee name;
		''' </param>
		Public Function GetEmployeeShortname(ByVal employmentId As Guid?) As String Implements IGetObjectNameCommand.GetEmployeeShortname
			If employmentId Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					' The navigation to ADR is translated into a join inside the same query. The
					' result is Nothing both when the employment does not exist and when the
					' related short name is null.
					Return context.ADR_BeschäftigungenSet _
					  .Where(Function(x) x.BeschäftigungUID = employmentId.Value) _
					  .Select(Function(x) x.ADR.Kürzel) _
					  .FirstOrDefault
				End Using
			End If
		End Function
		''' <summary>
		''' Returns the name of the employee (ADR_Beschäftigungen)
		''' </summary>
		''' <param name="employmentId">
		''' Represents the id (ADR_Beschäftigungen.BeschäftigungUID) of type System.Nullable(Of System.Guid) for  which to find the employee name;
		''' </param>
		Public Function GetEmployeeName(ByVal employmentId As Guid?) As String Implements IGetObjectNameCommand.GetEmployeeName
			If employmentId Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Return context.ADR_BeschäftigungenSet _
					  .Where(Function(x) x.BeschäftigungUID = employmentId.Value) _
					  .Select(Function(x) x.ADR.Rufname) _
					  .FirstOrDefault
				End Using
			End If
		End Function
#End Region
#Region " Kundenbetrieb Commands "
		Function GetCustomerAddressName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetCustomerAddressName

			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					' Here the whole entity is loaded before the name is read, unlike the
					' Select-then-FirstOrDefault methods, which fetch only the one column. The
					' null-conditional returns Nothing when no row matches.
					Return context.KundenbetriebeSet _
									.FirstOrDefault(Function(s) s.BetriebUID = id.Value)?.Bezeichnung

				End Using
			End If
		End Function
		Function GetLocationName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetLocationName

			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Return context.LocationsSet _
									.FirstOrDefault(Function(s) s.LocationUID = id.Value)?.Bezeichnung

				End Using
			End If
		End Function

		Function GetBusinessName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetBusinessName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Return context.FST_BetriebeSet _
										.FirstOrDefault(Function(s) s.BetriebUID = id.Value)?.Bezeichnung

				End Using
			End If
		End Function

		Function GetSprintName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetSprintName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Return context.SprintsSet _
										.FirstOrDefault(Function(s) s.SprintUID = id.Value)?.Bezeichnung

				End Using
			End If
		End Function


		Function GetDepartmentName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetDepartmentName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Return context.FST_AbteilungenSet _
										.FirstOrDefault(Function(s) s.AbteilungUID = id.Value)?.Bezeichnung

				End Using
			End If
		End Function

		Function GetCategoryName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetCategoryName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Return context.KategorienSet _
										.FirstOrDefault(Function(s) s.KategorieUID = id.Value)?.Bezeichnung

				End Using
			End If
		End Function


		Function GetGroupName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetGroupName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Return context.GruppenSet _
										.FirstOrDefault(Function(s) s.GruppeUID = id.Value)?.Bezeichnung

				End Using
			End If
		End Function


#End Region
		Function GetContactName(ByVal id As Guid?) As String Implements IGetObjectNameCommand.GetContactName
			If id Is Nothing Then
				Return Nothing
			Else
				Using context = _contextFactory.Invoke()
					Dim contact = context.AnsprechpartnerSet _
					.FirstOrDefault(Function(s) s.AnsprechpartnerUID = id.Value)

					' When no contact matches, both arguments are null and String.Format turns
					' them into empty strings, so the result is a single space rather than
					' Nothing. A missing first or last name likewise leaves a leading or trailing
					' space, e.g. Nothing and "Meier" give " Meier".
					Return String.Format("{0} {1}", contact?.Vorname, contact?.Nachname)
				End Using
			End If
		End Function

	End Class
End Namespace
