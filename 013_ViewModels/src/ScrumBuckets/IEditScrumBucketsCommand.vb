' Exposes scrum bucket editing as one parameterless call that returns nothing.
Imports ViewModels.Command.Interface

Namespace ScrumBuckets
    Public Interface IEditScrumBucketsCommand

        Sub EditBuckets()

    End Interface
End Namespace
