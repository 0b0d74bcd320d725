' Keeps pending additions, edits and deletions of version info records in memory and overlays them
' on database reads, so callers see uncommitted changes. Reads project TaskVersionInfoSet rows
' into VersionInfo objects through the private GetInfo query, and the public lookups merge those
' results with the pending sets. Saving applies edits, then deletions, then inserts to one
' Entities context. Only the parameterless SaveChanges opens its own context, commits it and
' clears the pending sets.
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.TaskManagement
Imports System.Data.Entity

Namespace TaskManagement

    <RepositoryComponent>
    Public Class VersionInfoRepository
        Implements IVersionInfoRepository, IDataComponent

#Region "Fields"

        ''' <summary>
        ''' Invoked for every read and for the parameterless save, so each call works on its own
        ''' context that is disposed afterwards.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Objects whose edits are pending. Membership follows VersionInfo's own equality.
        ''' </summary>
        Private _changedInfo As New HashSet(Of VersionInfo)
        ''' <summary>
        ''' Only keys are kept for deletions, since the row is removed by VersionInfoUID.
        ''' </summary>
        Private _deletedInfo As New HashSet(Of Guid)
        Private _newInfo As New HashSet(Of VersionInfo)

#End Region

#Region "Constructors"

        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If

            _contextFactory = contextFactory

        End Sub

#End Region

#Region "Methods"

        Public Sub Add(info As VersionInfo) Implements IVersionInfoRepository.Add

            If info Is Nothing Then
                Return
            End If
            If Not _newInfo.Contains(info) Then
                _newInfo.Add(info)
            End If

        End Sub

        ''' <summary>
        ''' An object that is still only pending as new is simply dropped, so nothing reaches the
        ''' database. Otherwise its key is queued for removal. Its pending edits are discarded in
        ''' both cases.
        ''' </summary>
        Public Sub Delete(info As VersionInfo) Implements IVersionInfoRepository.Delete

            If info Is Nothing Then
                Return
            End If
            If _newInfo.Contains(info) Then
                _newInfo.Remove(info)
            Else
                _deletedInfo.Add(info.VersionInfoUID)
            End If
            _changedInfo.Remove(info)

        End Sub

        Public Sub MarkAsChanged(info As VersionInfo) Implements IVersionInfoRepository.MarkAsChanged

            If info Is Nothing Then
                Return
            End If
            If Not _changedInfo.Contains(info) Then
                _changedInfo.Add(info)
            End If

        End Sub

        Public Function GetInfo(id As Guid) As VersionInfo Implements IVersionInfoRepository.GetInfo

            Dim item = (From x In _changedInfo.Union(_newInfo)
                        Where x.VersionInfoUID = id).FirstOrDefault()
            ' A pending copy wins over the stored row. A deleted id returns Nothing here without
            ' querying the database.
            If item IsNot Nothing OrElse _deletedInfo.Contains(id) Then
                Return item
            End If

            Using context = _contextFactory.Invoke

                item = GetInfo(context).FirstOrDefault(Function(x) x.VersionInfoUID = id)

            End Using
            Return item

        End Function

        Public Function GetTaskInfo(taskId As Guid) As IEnumerable(Of VersionInfo) Implements IVersionInfoRepository.GetTaskInfo

            Dim items As IEnumerable(Of VersionInfo)

            Using context = _contextFactory.Invoke

                context.SetAsReadOnly()

                ' Rows for changed items are excluded as well as deleted ones, so the in-memory
                ' copy replaces the stored row instead of appearing twice.
                Dim deletedItems = (From x In _changedInfo
                                    Select x.VersionInfoUID).
                                  Union(_deletedInfo)
                ' ToList runs the query before the context is disposed at End Using.
                items = GetInfo(context).
                        Where(Function(x) x.TaskUID = taskId AndAlso Not deletedItems.Contains(x.VersionInfoUID)).ToList()

            End Using

            ' This query is deferred, so it reflects the pending sets at the time the caller
            ' enumerates the result, not at the time of the call.
            Dim newAndChangedItems = (From x In _changedInfo.Union(_newInfo)
                                      Where x.TaskUID = taskId AndAlso Not _deletedInfo.Contains(x.VersionInfoUID))
            Return items.Union(newAndChangedItems)

        End Function

        Private Function GetInfo(context As Entities) As IQueryable(Of VersionInfo)

            ' The projection yields detached VersionInfo objects. Editing them changes nothing
            ' until MarkAsChanged and a save.
            Return From x In context.TaskVersionInfoSet
                   Select New VersionInfo With {
                       .AvailableSinceVersion = x.AbVersion,
                       .CategoryUID = x.KategorieUID,
                       .CustomerInformation = x.KundenInfo,
                       .InternalInformation = x.InterneInfo,
                       .TaskUID = x.TaskUID,
                       .VersionInfoUID = x.VersionInfoUID
                   }

        End Function

        Public Sub ClearChanges() Implements IVersionInfoRepository.ClearChanges, IRepository.ClearChanges

            _changedInfo.Clear()
            _deletedInfo.Clear()
            _newInfo.Clear()

        End Sub

        Public Sub SaveChanges() Implements IVersionInfoRepository.SaveChanges, IRepository.SaveChanges

            Using context = _contextFactory.Invoke

                ' Opening the connection explicitly keeps it open for the lookups and the final
                ' save within this context.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only if context.SaveChanges succeeds. If the save throws, the pending sets
                ' survive for another attempt.
                ClearChanges()

            End Using

        End Sub

        ''' <summary>
        ''' Only stages the changes in the shared context. Committing it and clearing the pending
        ''' sets are left to other code.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges

            SaveChanges(context.EntitiesContext)

        End Sub

        Public Sub SaveChanges(context As Entities)

            If _changedInfo.Count > 0 Then
                SaveChangedInfo(context)
            End If

            If _deletedInfo.Count > 0 Then
                SaveDeletedInfo(context)
            End If

            If _newInfo.Count > 0 Then
                SaveNewInfo(context)
            End If

        End Sub

        ''' <summary>
        ''' Loads all affected rows in one query keyed by id. Changed objects whose row no longer
        ''' exists are skipped.
        ''' </summary>
        Private Sub SaveChangedInfo(context As Entities)

            Dim ids = (From x In _changedInfo
                       Select x.VersionInfoUID)
            Dim dict = context.TaskVersionInfoSet.
                       Where(Function(x) ids.Contains(x.VersionInfoUID)).
                       ToDictionary(Function(x) x.VersionInfoUID,
                                    Function(x) x)
            Dim item As TaskVersionInfo = Nothing
            For Each info In _changedInfo

                If Not dict.TryGetValue(info.VersionInfoUID, item) Then
                    Continue For
                End If
                item.AbVersion = info.AvailableSinceVersion
                item.InterneInfo = info.InternalInformation
                item.KategorieUID = info.CategoryUID
                item.KundenInfo = info.CustomerInformation
                item.TaskUID = info.TaskUID
                item.VersionInfoUID = info.VersionInfoUID

            Next

        End Sub

        ''' <summary>
        ''' Rows must be loaded into the context before RemoveRange can mark them. Ids without a row
        ''' are ignored.
        ''' </summary>
        Private Sub SaveDeletedInfo(context As Entities)

            context.TaskVersionInfoSet.RemoveRange((From x In context.TaskVersionInfoSet
                                                    Where _deletedInfo.Contains(x.VersionInfoUID)).ToList())

        End Sub

        Private Sub SaveNewInfo(context As Entities)

            Dim items = From x In _newInfo
                        Select New TaskVersionInfo With {
                            .AbVersion = x.AvailableSinceVersion,
                            .InterneInfo = x.InternalInformation,
                            .KategorieUID = x.CategoryUID,
                            .KundenInfo = x.CustomerInformation,
                            .TaskUID = x.TaskUID,
                            .VersionInfoUID = x.VersionInfoUID
                        }
            ' AddRange enumerates the projection once, creating one new entity per pending object.
            context.TaskVersionInfoSet.AddRange(items)

        End Sub

#End Region

    End Class

End Namespace
