' Three scheduler resource kinds form a Business, Department, Workplace hierarchy in which each
' level stores the Guids of itself and its ancestors. Each exposes name and color through
' IResource and reports a fixed ResourceType. Their Id and ParentId keys come from ResourceIdsBase
' and stay Empty until SetKeys is called with a factory for that type.
Imports Models.SchedulerPlanningResources
Imports System
Imports Models.SchedulerPlanningResources.Ids

Namespace SchedulerPlanningResources
    Public Class Business
        Inherits ResourceIdsBase(Of Business)
        Implements IResource

        Public Property BusinessId As Guid
        Public Property Name As String Implements IResource.Name
        Public Property Color As Integer Implements IResource.Color
        Public ReadOnly Property Type As ResourceType Implements IResource.Type
            Get
                Return ResourceType.Business
            End Get
        End Property
    End Class

    Public Class Department
        Inherits ResourceIdsBase(Of Department)
        Implements IResource

        Public Property DepartmentId As Guid
        ''' <summary>
        ''' The ancestor Guid is kept so both the composite key and the parent key, which equals the
        ''' owning Business's key, can be built from this object alone.
        ''' </summary>
        Public Property BusinessId As Guid
        Public Property Name As String Implements IResource.Name
        Public Property Color As Integer Implements IResource.Color
        Public ReadOnly Property Type As ResourceType Implements IResource.Type
            Get
                Return ResourceType.Department
            End Get
        End Property
    End Class

    Public Class Workplace
        Inherits ResourceIdsBase(Of Workplace)
        Implements IResource

        Public Property WorkplaceId As Guid
        Public Property DepartmentId As Guid
        Public Property BusinessId As Guid

        Public Property Name As String Implements IResource.Name
        Public Property Color As Integer Implements IResource.Color
        Public ReadOnly Property Type As ResourceType Implements IResource.Type
            Get
                Return ResourceType.Workplace
            End Get
        End Property
    End Class
End Namespace
