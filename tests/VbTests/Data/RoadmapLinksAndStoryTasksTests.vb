Imports Models.Roadmaps
Imports Models.Roadmaps.Goals
Imports Models.TaskManagement
Imports Repositories.DCS
Imports ViewModels.Tasks
Imports Xunit

Namespace DataTests
    ''' <summary>The roadmap links picker and a user story's editor on component systems of 012's Kernel, on MariaDB.</summary>
    Public Class RoadmapLinksAndStoryTasksTests
        ''' <summary>
        ''' A goal is assigned to a roadmap and saved through one component system, then looked up
        ''' through a picker built on a second one.
        ''' </summary>
        <Fact>
        Public Sub LinksPickerListsTheGoalsOfTheSelectedRoadmap()
            Dim system = New Kernel(Contexts).Get(Of IRoadmapsDataComponentSystem)()
            Dim roadmap As New Roadmap With {.Id = Guid.NewGuid(), .Name = "Kassensystem", .Shortname = "KS", .From = New Date(Date.Today.Year, 3, 1), .Until = New Date(Date.Today.Year, 9, 30)}
            Dim goal As New Goal With {.Id = Guid.NewGuid(), .Name = "Bondrucker"}
            system.Roadmaps.Add(roadmap)
            system.Goals.Add(goal)
            system.Goals.AddAssignment(New GoalAssignment With {.Id = Guid.NewGuid(), .GoalId = goal.Id, .RoadmapId = roadmap.Id})
            system.SaveChanges()
            Try
                ' A second Kernel gives the picker its own component system, so the roadmap and
                ' goal are read back from the database.
                Dim picker As New ViewModels.Roadmaps.Lists.SelectRoadmapLinksViewModel(New Kernel(Contexts).Get(Of IRoadmapsDataComponentSystem)())
                picker.Roadmaps.LoadRoadmapsAsync().Wait()
                ' Selecting the roadmap starts loading its goals, and nothing returned here can be
                ' awaited. SpinUntil therefore polls for up to 10000 ms, and If(..., False) treats
                ' a Goals list that is still Nothing as no match.
                picker.Roadmaps.SelectedRoadmap = picker.Roadmaps.Roadmaps.Single(Function(r) r.Id = roadmap.Id)
                Assert.True(Threading.SpinWait.SpinUntil(Function() If(picker.Goals.Goals?.Any(Function(g) g.Id = goal.Id), False), 10000))
            Finally
                ' Only the roadmap row is removed, matched by its RoadmapUID.
                RemoveRows(Function(c) c.RoadmapsSet, Function(x) x.RoadmapUID = roadmap.Id)
            End Try
        End Sub

        <Fact>
        Public Sub NewTaskOfAUserStoryIsCreatedOnTheStorysDataComponents()
            ' handed starts as Nothing and is set when the component is asked for a command
            ' together with a component system.
            Dim handed As IFlatTaskDataComponentSystem = Nothing
            ' The fake CreateTask adds a task carrying the new task's TaskOrFeedUID to the
            ' component system it was handed, then reports success.
            Dim command = New InterfaceFake(Of ICreateTaskCommand)().Answer("CreateTask", Function(args)
                                                                                              Dim data = DirectCast(args(0), Models.Tasks.NewTaskData)
                                                                                              handed.Tasks.Add(New TaskData With {.TaskUID = data.TaskOrFeedUID, .Name = "Bon drucken"})
                                                                                              Return True
                                                                                          End Function).Instance
            Dim component = New InterfaceFake(Of ICreateTaskCommandComponent)().Answer("GetCreateTaskCommand", Function(args)
                                                                                                               ' handed keeps the last non-Nothing system passed
                                                                                                               ' in, so a later call without one does not clear it.
                                                                                                               If args(0) IsNot Nothing Then handed = DirectCast(args(0), IFlatTaskDataComponentSystem)
                                                                                                               Return command
                                                                                                           End Function).Instance
            Dim editor As New ViewModels.TaskManagement.UserStories.EditUserStoryViewModel(New Kernel(Contexts).Get(Of IUserStoryDataComponentSystem)(), Nothing, New ViewModels.CommandComponentSystem(component)) With {
                .Story = New UserStory With {.Id = Guid.NewGuid(), .Name = "Kasse"}}

            editor.CreateTask()

            ' The task added by the fake command becomes the selected task, so the editor must
            ' find it on the component system it handed to the command.
            Assert.Equal("Bon drucken", editor.SelectedTask.Name)
        End Sub

        <Fact>
        Public Sub ANewUserStoryStartsWithoutThePreviousStorysTasks()
            Dim editor As New ViewModels.TaskManagement.UserStories.EditUserStoryViewModel(New Kernel(Contexts).Get(Of IUserStoryDataComponentSystem)()) With {
                .Story = New UserStory With {.Id = Guid.NewGuid(), .Name = "Kasse"}}
            ' This task is in the editor's list before the new story is created.
            editor.Tasks.Add(New TaskData With {.TaskUID = Guid.NewGuid(), .Name = "Bon drucken"})

            ' Wait blocks until creation finishes, so the check sees the editor's state
            ' afterwards.
            editor.CreateUserStory().Wait()

            Assert.Empty(editor.Tasks)
        End Sub

        <Fact>
        Public Sub AnEmploymentIsOfferedAsParticipantOnlyOnceAStoryIsOpened()
            ' The employment selection component is a fake with no answers configured.
            Dim commands As New ViewModels.CommandComponentSystem(New InterfaceFake(Of ViewModels.Employees.Command.ISelectEmploymentCommandComponent)().Instance)
            Dim editor As New ViewModels.TaskManagement.UserStories.EditUserStoryViewModel(New Kernel(Contexts).Get(Of IUserStoryDataComponentSystem)(), Nothing, commands)
            ' Before any story is opened, no employment participant can be added.
            Assert.False(editor.Participants.CanAddEmploymentParticipant)

            editor.OpenUserStory(New UserStory With {.Id = Guid.NewGuid(), .Name = "Kasse"}).Wait()

            Assert.True(editor.Participants.CanAddEmploymentParticipant)
        End Sub
    End Class
End Namespace
