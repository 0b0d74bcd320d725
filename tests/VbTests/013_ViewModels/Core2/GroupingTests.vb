Imports Models.Grouping
Imports Models.TaskManagement
Imports ViewModels.Grouping
Imports ViewModels.Grouping.DataAdapter
Imports Xunit

Namespace Core2

    Public Class GroupingTests

        ''' <summary>
        ''' Acts as both the adapter factory and the folder adapter. It has no task-context adapter
        ''' and returns no folders, so any name, colour or icon the group shows can only come from
        ''' the task's own fields.
        ''' </summary>
        Private Class NoFolders
            Implements IGroupingDataAdapterFactory, ITaskFolderGroupingDataAdapter
            Public Function GetTaskContextGroupingDataAdapter() As ITaskContextGroupingDataAdapter Implements IGroupingDataAdapterFactory.GetTaskContextGroupingDataAdapter
                Return Nothing
            End Function
            Public Function GetTaskFolderGroupingDataAdapter() As ITaskFolderGroupingDataAdapter Implements IGroupingDataAdapterFactory.GetTaskFolderGroupingDataAdapter
                Return Me
            End Function
            Public Function GetFoldersWithParents(ids As IEnumerable(Of Guid)) As IEnumerable(Of TaskFolder) Implements ITaskFolderGroupingDataAdapter.GetFoldersWithParents
                Return New List(Of TaskFolder)
            End Function
        End Class

        <Fact>
        Public Sub TaskFolderGroupService_GroupsTasksByTheirFolderWithItsColourAndIcon()
            Dim folder = Guid.NewGuid()
            ' ProjectUID serves as the folder id, and the folder name, colour and icon are carried
            ' on the task.
            Dim task As New TaskData With {.ProjectUID = folder, .Groupable_TaskFolderName = "Vertrieb", .Groupable_TaskFolderColor = 255, .Groupable_TaskFolderIcon = {1, 2}}
            Dim service = New GroupServiceFactory(New NoFolders()).GetTaskFolderGroupService()
            ' Writes the grouping values onto the task itself, which the asserts below read back.
            service.SetGroupings({task})
            Assert.Equal(folder, task.Groupable_Id)
            Assert.Equal("Vertrieb", task.Groupable_Name)
            Assert.Equal(255, task.Groupable_Color)
            ' Assert.Equal compares the byte arrays by content, not by reference.
            Assert.Equal(New Byte() {1, 2}, task.Groupable_Icon)
        End Sub

    End Class

End Namespace
