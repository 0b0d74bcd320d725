' Maps a resource to its parent key, which is nullable and may be Nothing.
Namespace SchedulerPlanningResources.Ids
    Public Interface IResourceParentIdProvider(Of TResource)
        Function GetParentId(resource As TResource) As ResourceKey?
    End Interface
End Namespace
