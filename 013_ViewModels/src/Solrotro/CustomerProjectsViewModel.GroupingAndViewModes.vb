' Holds the part of the customer projects view model that resolves a sprint's display name and
' switches how project tasks are grouped. GetSprintName runs its database lookups on a background
' task. It reads the sprint by id, then the customer project the sprint points to, and joins the
' two names. SelectedTaskGroupMode keeps the current grouping in a shared field. Each real change
' notifies bindings, raises TaskGroupModeChanged and then starts the load that fits the new mode.
' The enums and delegates declare the modes and event handler shapes that the rest of the class
' uses.
Imports Common
Imports Contracts
Imports Controls
Imports ExtensionMethods
Imports GLEx.ExtensionMethods
Imports GLExportsHelpers
Imports HR.Intranet
Imports HR.Intranet.Server
Imports HR.Intranet.Server.EXPORTS
Imports HR.Intranet.Server.ExtensionMethods
Imports HR.Intranet.Server.Interfaces
Imports HR.Intranet.Server.Metadata
Imports HR.Intranet.Server.Structures
Imports HumanResourcesEnums
Imports Newtonsoft.Json
Imports NodaTime
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading
Imports System.Threading.Tasks
Imports Authentication
Imports ViewModels.Authorization
Imports ViewModels.Contracts.Teamwork
Imports Models.Teamwork
Imports ViewModels.Solrotro

Namespace Solrotro
Partial Public Class CustomerProjectsViewModel
    Inherits AutoSaveViewModelBase
    Implements IAutoSaveListener


#Region "Property change event"

#End Region


    ''' <summary>
    ''' Returns "customer project name - sprint name", or an empty string when the id matches no
    ''' sprint or the sprint's customer project is not found; database exceptions reach the awaiting
    ''' caller.
    ''' </summary>
    Public Async Function GetSprintName(sprintId As Guid) As Task(Of String)
        ' StartNew moves the blocking database calls onto a thread-pool thread, so awaiting this
        ' from the UI thread does not freeze it.
        Return Await Task.Factory.StartNew(
            Function()
                Dim theSprint As IHRSprintsNodaTime = Nothing
                Dim theCustomerProjects As ICollection = Nothing
                Dim theCustomerProject As IHRCustomerProjectsNodaTime = Nothing

                Using DB As New Global.Zeiterfassung.DBConnect(False)

                    Using theClient As New Global.Zeiterfassung.DBConnect()
                        Try
                            ' FirstOrDefault yields Nothing for an unknown id, which skips the
                            ' project lookup below.
                            theSprint = theClient.GetSprints(sprintId:=sprintId).FirstOrDefault

                            If theSprint IsNot Nothing Then
                                With New CompanyConnectorNodaTime()
                                    ' The project is looked up through the sprint's
                                    ' CustomerProjectUID, so only the project that owns this
                                    ' sprint is read.
                                    theCustomerProjects = .GetCustomerProjects(theClient, customerProjectId:=theSprint.CustomerProjectUID)
                                    theCustomerProject = theCustomerProjects.Cast(Of HR.Intranet.Server.BaseClasses.PrimaryKey).FirstOrDefault
                                End With
                            End If

                        Catch
                            Throw
                        End Try
                    End Using

                    ' Example: project "Alpha" and sprint "Sprint 3" give "Alpha - Sprint 3"; if
                    ' either lookup came back empty, the result is "".
                    Return If(theSprint Is Nothing OrElse theCustomerProject Is Nothing, "", theCustomerProject.Name & " - " & theSprint.Name)
                End Using
            End Function)
    End Function

#Region "Expressions"



#End Region


#Region "Usernames"


#End Region

#Region "Group and sort project tasks"


    Private Enum FilterMode As Integer
        MyTasks
        MyTasksAndTeamTasks
        AllTasks
    End Enum

#End Region


#Region "PropertyChanged handling"

#End Region

#Region "Property changed handling"

#End Region


#Region "View switching"

#End Region

    Public Delegate Sub ReDrawProjectHeaderEventHandler(ByVal sender As Object)

    Private Enum ProjectTasksTileViewMode
        Normal
        Leader
    End Enum


    Public Delegate Sub ProjectTasksTileViewModeChangedEventHandler(ByVal sender As Object)


#Region "Expand / collapse project team tasks"


#End Region


#Region "Save new layout after changing project tasks layout"

    Public Delegate Sub TaskGroupModeChangedEventHandler(ByVal sender As Object)
    Public Enum TasksGroupMode
        State
        Bucket
    End Enum

    Public Event TaskGroupModeChanged As TaskGroupModeChangedEventHandler

    ''' <summary>
    ''' Groups the tasks by state or by the buckets of the selected bucket set; the tasks are
    ''' loaded again, in bucket grouping together with the buckets.
    ''' </summary>
    Public Property SelectedTaskGroupMode As TasksGroupMode
        Get
            Return _selectedTaskGroupMode
        End Get
        Set(value As TasksGroupMode)
            ' Assigning the mode that is already set returns here, so a no-op assignment causes no
            ' notification, no event and no reload.
            If _selectedTaskGroupMode = value Then Return
            _selectedTaskGroupMode = value
            OnPropertyChanged(NameOf(SelectedTaskGroupMode))
            ' The event fires after the field is updated, so handlers that read
            ' SelectedTaskGroupMode already see the new value.
            RaiseEvent TaskGroupModeChanged(Me)
            ' Bucket mode loads buckets; State, the only other value, loads the project links
            ' instead.
            If value = TasksGroupMode.Bucket Then TryLoadBuckets() Else TryLoadProjectLinks()
        End Set
    End Property


#End Region

#Region "Drag / drop tasks between rows (changing planned days for the current/changed/dropped project member)"

#End Region

    Public Delegate Sub OnRefreshTasksEventHandler(ByVal sender As Object)

    Public Delegate Sub ProjectMemberRowChangedEventHandler(ByVal sender As Object)

#Region "Expand/collapse single member header"

#End Region

#Region "Update Project members percentage"

#End Region

#Region "Project team members group collapse or expand"

#End Region


End Class
End Namespace
