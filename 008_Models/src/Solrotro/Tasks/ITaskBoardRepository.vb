' Loads task-board tasks for a SmartView, either for the view alone or narrowed by sprints,
' customer projects, teams or employments, each taking the current userEmploymentId. Every list
' getter from GetViewTasks on has an Observer twin with the same parameters, which returns a
' TELDARA.IObserver(Of BoardTask) instead of a list. ChangeGroup moves a task to another group id
' under a TaskGroupings choice.
Imports Models.TaskManagement

Namespace Solrotro.Tasks
Public Interface ITaskBoardRepository

    Function GetTask(ByVal id As Guid) As BoardTask

    ''' <summary>
    ''' GetTask and GetTasks take no userEmploymentId, unlike the other getters.
    ''' </summary>
    Function GetTasks(ByVal ids As IEnumerable(Of Guid), ByVal view As SmartView) As IEnumerable(Of BoardTask)

    Function GetViewTasks(ByVal view As SmartView, ByVal userEmploymentId As Guid) As IList(Of BoardTask)

    Function GetSprintTasks(ByVal sprintIds As IEnumerable(Of Guid), ByVal view As SmartView, ByVal userEmploymentId As Guid) As IList(Of BoardTask)

    Function GetCustomerProjectTasks(ByVal projectIds As IEnumerable(Of Guid), ByVal view As SmartView, ByVal userEmploymentId As Guid) As IList(Of BoardTask)

    Function GetTeamTasks(ByVal teamIds As IEnumerable(Of Guid), ByVal view As SmartView, ByVal userEmploymentId As Guid) As IList(Of BoardTask)

    Function GetEmploymentViewTasks(ByVal employmentIds As IEnumerable(Of Guid), ByVal view As SmartView, ByVal userEmploymentId As Guid) As IList(Of BoardTask)

    Sub ChangeGroup(ByVal task As BoardTask, ByVal grouping As TaskGroupings, ByVal newGroupId As Guid)

    Function OrderTasks(ByVal tasks As IEnumerable(Of BoardTask)) As IEnumerable(Of BoardTask)

    Function GetViewTasksObserver(ByVal view As SmartView, ByVal userEmploymentId As Guid) As TELDARA.IObserver(Of BoardTask)

    ''' <summary>
    ''' This observer is named in the singular, unlike the others, and pairs with GetSprintTasks.
    ''' </summary>
    Function GetSprintTaskObserver(ByVal sprintIds As IEnumerable(Of Guid), ByVal view As SmartView, ByVal userEmploymentId As Guid) As TELDARA.IObserver(Of BoardTask)

    Function GetCustomerProjectTasksObserver(ByVal projectIds As IEnumerable(Of Guid), ByVal view As SmartView, ByVal userEmploymentId As Guid) As TELDARA.IObserver(Of BoardTask)

    Function GetTeamTasksObserver(ByVal teamIds As IEnumerable(Of Guid), ByVal view As SmartView, ByVal userEmploymentId As Guid) As TELDARA.IObserver(Of BoardTask)

    Function GetEmploymentViewTasksObserver(ByVal employmentIds As IEnumerable(Of Guid), ByVal view As SmartView, ByVal userEmploymentId As Guid) As TELDARA.IObserver(Of BoardTask)

End Interface
End Namespace
