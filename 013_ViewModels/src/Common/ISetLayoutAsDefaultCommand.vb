' Marks a Layout as the default and reports the outcome as a Boolean.
Imports Models.Common

Namespace Common
    Public Interface ISetLayoutAsDefaultCommand

        Function SetLayoutAsDefault(layout As Layout) As Boolean

    End Interface
End Namespace
