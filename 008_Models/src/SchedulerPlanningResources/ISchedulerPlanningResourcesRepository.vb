' Describes resources for scheduler planning, businesses, departments and workplaces, each with a
' key, an optional parent key, a type, a name and a color. The repository builds these lists from
' business and department ids, taking a factory whose providers compute each resource's key and
' parent key.
Imports Models.SchedulerPlanningResources.Ids

Namespace SchedulerPlanningResources
    Public Enum ResourceType
        ''' <summary>
        ''' None is -1, so Business is 0, Department 1 and Workplace 2.
        ''' </summary>
        None = -1
        Business
        Department
        Workplace
    End Enum

    Public Interface IResourceIds
        ReadOnly Property Id As ResourceKey
        ReadOnly Property ParentId As ResourceKey?
    End Interface

    Public Interface IResource
        Inherits IResourceIds
        ReadOnly Property Type As ResourceType
        ReadOnly Property Name As String
        ReadOnly Property Color As Integer
    End Interface

    Public Interface ISchedulerPlanningResourcesRepository

        Function GetBusinesses(
            businessIds As IEnumerable(Of Guid),
            resourceIdFactory As IResourceIdFactory(Of Business)
        ) As IList(Of IResource)

        Function GetDepartments(
            businessIds As IEnumerable(Of Guid),
            departmentIds As IEnumerable(Of Guid),
            resourceIdFactory As IResourceIdFactory(Of Department)
        ) As IList(Of IResource)

        Function GetWorkplaces(
            businessIds As IEnumerable(Of Guid),
            departmentIds As IEnumerable(Of Guid),
            resourceIdFactory As IResourceIdFactory(Of Workplace)
        ) As IList(Of IResource)
    End Interface
End Namespace
