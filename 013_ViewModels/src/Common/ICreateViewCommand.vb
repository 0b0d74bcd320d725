' Creates a view from NewViewData and reports the outcome as a Boolean.
Imports HumanResourcesEnums
Imports Models.Common

Namespace Common
    Public Interface ICreateViewCommand

        Function CreateView(viewData As NewViewData) As Boolean

    End Interface
End Namespace
