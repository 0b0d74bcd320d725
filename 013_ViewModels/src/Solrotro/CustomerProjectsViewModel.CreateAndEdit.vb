' Creates project tasks, sub tasks and customer projects and edits scrum buckets for this view
' model, each driven by an optional injected command. Every entry point raises BusyOperations on
' entry and lowers it in Finally, so the counter stays balanced on early returns and exceptions.
' The task methods first create the task under a fresh Guid through the create-task command. If
' that reports success, they read the task back from the repository on a background task, add it
' to _tasks and call RefreshTasks. Errors are passed to the exception handler with a localized
' message and the method name, and are not rethrown.
Imports System.Linq
Imports Models.Enums
Imports Models.Tasks
Imports Models.Solrotro
Imports ViewModels.Tasks
Imports ViewModels.Solrotro
Imports NodaTime

Imports Models

Imports ViewModels.Solrotro.TimeTrackings
Imports FENNETO.Extensions


Namespace Solrotro

	Partial Public Class CustomerProjectsViewModel
		Inherits AutoSaveViewModelBase
		Implements IAutoSaveListener

#Region "Create project member task"

		''' <summary>
		''' Creates a new project member task async
		''' </summary>
		Public Async Sub CreateProjectMemberTaskAsync()
			Try
				BusyOperations += 1

				' The Return still runs the Finally block, so BusyOperations is decremented. A
				' project member must be selected, because that member's EmploymentUID becomes the
				' task's editor.
				If Me._createTaskCommand Is Nothing OrElse Not (IsProjectMemberSelected AndAlso Me._selectedProject IsNot Nothing) Then Return

				' The Guid is generated here rather than by the command, so the same id can be
				' used to fetch the new task after creation.
				Dim newTaskUid As Guid = Guid.NewGuid

				'Create the task
				Dim createTask As Boolean = Me._createTaskCommand.CreateTask(New NewTaskData() With {
					.TaskOrFeedUID = newTaskUid,
					.CreatorEmploymentUID = Me._userEmploymentUID,
					.CustomerProjectUID = Me._selectedProject.ProjectUID,
					.CustomerUID = Me._selectedProject.CustomerUID,
					.EditorUID = Me._selectedProjectMember.EmploymentUID,
					.ProjectUID = If(Me._selectedProject.DefaultTasksProjectUID, Guid.Empty),
					.Kind = HumanResourcesEnums.TaskArten.Task
				}, Nothing)

				' The task is loaded and shown only when CreateTask returns True; a False result
				' leaves _tasks unchanged.
				If createTask Then

					'Load the task into the view
					Dim newTaskData As ProjectTaskData = Await Task.Factory.StartNew(
						Function()
							' A bucket set id is passed only in Bucket grouping mode, otherwise
							' Nothing. The member task always gets 0 as the third argument.
							Return Me._repository.CustomerProjectTasks.GetTask(
								newTaskUid,
								If(Me._selectedTaskGroupMode = TasksGroupMode.Bucket, Me._selectedBucketSetId, Nothing),
								0
							)
						End Function)

					'Add the task to the list
					If newTaskData IsNot Nothing Then Me._tasks.Add(newTaskData)

					'Refresh the tasks
					Me.RefreshTasks()

				End If

			Catch ex As Exception
				Me._exceptionHandler.HandleException(Me._localizationService.ErrorCreatingTask, ex, NameOf(CreateProjectMemberTaskAsync))
			Finally
				BusyOperations -= 1
			End Try

		End Sub

#End Region

#Region "Create task (not sub task)"

		''' <summary>
		''' Creates a new project task async
		''' </summary>
		Public Async Function CreateProjectTaskAsync() As Task
			Try
				BusyOperations += 1

				' TaskTypeId is read through an awaited StartNew, so its value is fixed before the
				' new task data is built.
				Dim typeUid As Guid? = Await Task.Factory.StartNew(Function() Me.TaskTypeId)

				' Unlike the member variant, no selection beyond the project is needed. With no
				' task selected, the editor and state are left as Nothing.
				If Me._createTaskCommand IsNot Nothing AndAlso Me._selectedProject IsNot Nothing Then

					Dim newTaskUid As Guid = Guid.NewGuid

					'Create the task
					Dim createTask As Boolean = Me._createTaskCommand.CreateTask(New NewTaskData() With {
						.TaskOrFeedUID = newTaskUid,
						.CreatorEmploymentUID = Me._userEmploymentUID,
						.CustomerProjectUID = Me._selectedProject.ProjectUID,
						.CustomerUID = Me._selectedProject.CustomerUID,
						.ProjectUID = If(Me._selectedProject.DefaultTasksProjectUID, Guid.Empty),
						.EditorUID = If(Me.IsTaskSelected, Me._selectedTask.EditorUID, Nothing),
						.StateUID = If(Me.IsTaskSelected, Me._selectedTask.StateUID, Nothing),
						.TypeUID = typeUid,
						.Kind = HumanResourcesEnums.TaskArten.Task
					}, Nothing)

					If createTask Then

						'Load the task into the view
						Dim newTaskData As ProjectTaskData = Await Task.Factory.StartNew(
							Function()
								' With a selected task whose InternalSort is 5000, the value
								' passed is 5000 + 1000 = 6000; with no selection it is 0.
								Return Me._repository.CustomerProjectTasks.GetTask(
									newTaskUid,
									If(Me._selectedTaskGroupMode = TasksGroupMode.Bucket, Me._selectedBucketSetId, Nothing),
									If(Me.IsTaskSelected, Me._selectedTask.InternalSort + 1000, 0)
								)
							End Function)

						'Add the task to the list
						If newTaskData IsNot Nothing Then Me._tasks.Add(newTaskData)

						'Refresh the tasks
						Me.RefreshTasks()

					End If

				End If

			Catch ex As Exception
				' Creation failures share one localized message and differ only by the method name
				' passed along.
				Me._exceptionHandler.HandleException(Me._localizationService.ErrorCreatingTask, ex, NameOf(CreateProjectTaskAsync))
			Finally
				BusyOperations -= 1
			End Try

		End Function

#End Region

#Region "Create sub task"

		''' <summary>
		''' Creates a new sub task async
		''' </summary>
		Public Async Function CreateProjectSubTaskAsync() As Task
			Try
				BusyOperations += 1

				Dim typeUid As Guid? = Await Task.Factory.StartNew(Function() Me.TaskTypeId)

				' The selected task, if any, becomes the parent, and its editor and state are
				' copied to the new sub task. With no selection, the task is created without a
				' parent.
				If Me._createTaskCommand IsNot Nothing AndAlso Me._selectedProject IsNot Nothing Then

					Dim newTaskUid As Guid = Guid.NewGuid

					'Create the task
					Dim createTask As Boolean = Me._createTaskCommand.CreateTask(New NewTaskData() With {
						.TaskOrFeedUID = newTaskUid,
						.CreatorEmploymentUID = Me._userEmploymentUID,
						.CustomerProjectUID = Me._selectedProject.ProjectUID,
						.CustomerUID = Me._selectedProject.CustomerUID,
						.ProjectUID = If(Me._selectedProject.DefaultTasksProjectUID, Guid.Empty),
						.EditorUID = If(Not Me.IsTaskSelected, Nothing, Me._selectedTask.EditorUID),
						.StateUID = If(Not Me.IsTaskSelected, Nothing, Me._selectedTask.StateUID),
						.ParentTaskOrAnsweredFeedUID = If(Not Me.IsTaskSelected, Nothing, Me._selectedTask.TaskUID),
						.TypeUID = typeUid,
						.Kind = HumanResourcesEnums.TaskArten.Task
					}, Nothing)

					If createTask Then

						'Load the task into the view
						Dim newTaskData As ProjectTaskData = Await Task.Factory.StartNew(
							Function()
								' For a parent with InternalSort 5000 and SubTasksCountTotal 3,
								' the value passed is 5000 + 3 + 1 = 5004.
								Return Me._repository.CustomerProjectTasks.GetTask(
									newTaskUid,
									If(Me._selectedTaskGroupMode = TasksGroupMode.Bucket, Me._selectedBucketSetId, Nothing),
									If(Not Me.IsTaskSelected, 0, Me._selectedTask.InternalSort + Me._selectedTask.SubTasksCountTotal + 1)
								)
							End Function)

						'Add the task to the list
						If newTaskData IsNot Nothing Then Me._tasks.Add(newTaskData)

						'Refresh the tasks
						Me.RefreshTasks()

					End If

				End If

			Catch ex As Exception
				Me._exceptionHandler.HandleException(Me._localizationService.ErrorCreatingTask, ex, NameOf(CreateProjectSubTaskAsync))
			Finally
				BusyOperations -= 1
			End Try

		End Function

#End Region

#Region "Edit scrum buckets"

		''' <summary>
		''' Edits the buckets on scrum buckets set async
		''' </summary>
		Public Async Function EditScrumBucketsAsync() As Task
			Try
				BusyOperations += 1

				' With no bucket command set, the method only toggles the busy counter.
				If Me._editBucketsCommand IsNot Nothing Then
					Me._editBucketsCommand.EditBuckets()

					' Buckets are reloaded after EditBuckets returns, so the view picks up
					' whatever the command changed.
					Await Me.LoadBucketsAsync

				End If

			Catch ex As Exception
				Me._exceptionHandler.HandleException(Me._localizationService.ErrorExecuteCommand, ex, NameOf(EditScrumBucketsAsync))
			Finally
				BusyOperations -= 1
			End Try

		End Function

#End Region

#Region "Create customer project"

		''' <summary>
		''' Creates a new customer project async
		''' </summary>
		Public Async Function CreateCustomerProjectAsync() As Task
			Try
				BusyOperations += 1

				If Me._createCustomerProjectCommand IsNot Nothing Then

					' A result of Guid.Empty means no project was created, and the current
					' selection is then left as it is.
					Dim projectUID As Guid = Me._createCustomerProjectCommand.CreateProject()

					' Projects are reloaded before selecting, so the newly created project is in
					' _customerProjects for the lookup below.
					Await Me.LoadProjectsAsync(False)

					' If the reloaded list has no project with this id, FirstOrDefault yields
					' Nothing and SelectedProject is set to Nothing.
					If projectUID <> Guid.Empty Then Me.SelectedProject = Me._customerProjects.FirstOrDefault(Function(s) s.ProjectUID = projectUID)

				End If

			Catch ex As Exception
				Me._exceptionHandler.HandleException(Me._localizationService.ErrorExecuteCommand, ex, NameOf(CreateCustomerProjectAsync))
			Finally
				BusyOperations -= 1
			End Try

		End Function

#End Region

	End Class

End Namespace
