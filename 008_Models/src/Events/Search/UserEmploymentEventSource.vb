' Distinguishes the sources Employment, IsCreator and IsEditor. Employment is the zero default.
Namespace Events.Search

    Public Enum UserEmploymentEventSource

        Employment

        IsCreator

        IsEditor

    End Enum

End Namespace
