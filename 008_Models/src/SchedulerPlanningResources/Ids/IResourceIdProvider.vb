' Maps a resource of the given type to its key.
Namespace SchedulerPlanningResources.Ids
    Public Interface IResourceIdProvider(Of TResource)
        Function GetId(resource As TResource) As ResourceKey
    End Interface
End Namespace
