' Supplies the providers that compute a resource's key and its optional parent key.
Namespace SchedulerPlanningResources.Ids
    Public Interface IResourceIdFactory(Of TResource)
        Function GetIdProvider() As IResourceIdProvider(Of TResource)
        Function GetParentIdProvider() As IResourceParentIdProvider(Of TResource)
    End Interface
End Namespace
