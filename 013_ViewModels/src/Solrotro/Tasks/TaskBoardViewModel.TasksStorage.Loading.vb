' Loads the task board's collection of board tasks for a smart view, optionally narrowed to a
' selection mode and item ids, and keeps that query in fields so later reloads can repeat it. Each
' load clears the collection, fetches tasks, optionally runs the task-filter loader and fetches
' again, then adds the result. A reloading load also replaces the observer with one watching the
' new tasks. The reload entry points do nothing while the reload-disabled flag is set, whereas the
' public load always runs and clears that flag when it completes.
Imports System.Threading
Imports Models
Imports Models.Common.Collections
Imports DevExpressHelpers
Imports HumanResources.Helpers.Tools
Imports ExtensionMethods
Imports ExtensionMethods.Xaml
Imports ExtensionMethods.ComponentModel
Imports ExtensionMethods.Reflection
Imports ExtensionMethods.System
Imports ExtensionMethods.Collections
Imports ExtensionMethods.DateHandling
Imports Models.Auftragstamm
Imports Models.ScrumBuckets
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports Models.TimeTracking
Imports ViewModels.Scrumboard
Imports HumanResourcesEnums
Imports HumanResources.TaskManagement
Imports Models.TELDARA
Imports Models.Feeds
Imports Models.Calendar
Imports Models.Documents
Imports Models.Forms
Imports ViewModels.Finance
Imports ViewModels.Forms
Imports ExtensionMethods.Windows
Imports Models.Finance
Imports NodaTime
Imports ExtensionMethods.Windows.Media
Imports Models.Common
Imports ViewModels.Solrotro.Projects
Imports Models.Finance.Accounting
Imports Models.TaskManagement
Imports Models.ControllingData
Imports ExtensionMethods.DirectoryServices
Imports ExtensionMethods.Net

Namespace Solrotro.Tasks

    Partial Public Class TaskBoardViewModel
        Inherits AutoSaveViewModelBase

#Region "Datenspeicher"
        Partial Public Class TasksStorage
            Inherits ObservableCollection(Of BoardTask)
            Implements IDisposable

#Region "Events"
            Delegate Sub TaskChangedEventHandler(sender As Object, e As EventArgs)

#End Region

            Private Async Function LoadTasksAsync(smartView As SmartView, Optional selectionMode As TaskSelectionListContents? = Nothing, Optional selectionItemIds As IEnumerable(Of Guid) = Nothing, Optional reload As Boolean = False,
                                                  Optional reloadFilter As Boolean = True) As Task
                _smartView = smartView
                _mode = selectionMode
                _selectionItems = selectionItemIds

                ' The collection is emptied before the first await, so bound views show no tasks
                ' until the fetch finishes.
                Clear()

                ' The last argument is True only when a filter loader exists and reloadFilter is
                ' False; with reloadFilter True it is always False here.
                Dim tasks = Await GetTasksAsync(smartView, selectionMode, selectionItemIds, reload, True, Not _loadTaskFilters Is Nothing AndAlso Not reloadFilter)

                If reloadFilter Then
                    If Not _loadTaskFilters Is Nothing Then
                        ' After the filter loader has received the fetched tasks, the list is
                        ' fetched again with reload False and the last argument True, and only
                        ' this second result is added.
                        Await _loadTaskFilters(tasks)

                        tasks = Await GetTasksAsync(smartView, selectionMode, selectionItemIds, False, True, True)
                    End If
                End If

                ' Only a reloading load swaps in a new observer; loads with reload False keep the
                ' previous observer and its observed items.
                If reload Then
                    Observer = GetTasksObserver(smartView, selectionMode, selectionItemIds)
                    Observer?.SetItemsToObserve(tasks)
                End If

                AddRange(tasks)

                ' Set after the tasks are added, so any load that completes re-enables the reload
                ' methods.
                _disableReload = False
            End Function

            ''' <summary>
            ''' Callers of this Async Sub cannot await it, so they get no signal of completion or of
            ''' an exception.
            ''' </summary>
            Public Async Sub TryReloadTasksAsync(Optional fromTasksCache As Boolean = False, Optional reloadFilter As Boolean = True)
                Await ReloadTasksAsync(fromTasksCache, reloadFilter)
            End Sub

            ''' <summary>
            ''' Führt alle Tasks neu ein
            ''' </summary>
            Public Async Function ReloadTasksAsync(Optional fromTasksCache As Boolean = False, Optional reloadFilter As Boolean = True) As Task

                If _disableReload = True Then
                    Exit Function
                End If
                ' Reuses the view, mode and ids stored by the last load; fromTasksCache True
                ' becomes reload False, so no new observer is created.
                Await LoadTasksAsync(_smartView, _mode, _selectionItems, Not fromTasksCache, reloadFilter)

            End Function

            Public Async Function ReloadTasksAsync(smartView As SmartView, Optional selectionMode As TaskSelectionListContents? = Nothing, Optional selectionItemIds As IEnumerable(Of Guid) = Nothing) As Task
                If _disableReload = True Then
                    Exit Function
                End If
                Await LoadTasksAsync(smartView, selectionMode, selectionItemIds, True)

            End Function

            ''' <summary>
            ''' Unlike the reload overloads, this skips the disable-flag check and always passes
            ''' reload True, with filters rebuilt by default.
            ''' </summary>
            Public Async Function LoadTasksAsync(smartView As SmartView, Optional selectionMode As TaskSelectionListContents? = Nothing, Optional selectionItemIds As IEnumerable(Of Guid) = Nothing) As Task
                Await LoadTasksAsync(smartView, selectionMode, selectionItemIds, True)
            End Function

        End Class

#End Region

    End Class

End Namespace
