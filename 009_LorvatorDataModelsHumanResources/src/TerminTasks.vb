' Pure join record pairing one Tasks with one Termine by their Guid keys, under its own
' ZuordnungUID.
Imports HumanResourcesEnums
Public Class TerminTasks
    Public Property ZuordnungUID As Guid
    Public Property TaskUID As Guid
    Public Property TerminUID As Guid

    Public Overridable Property Termine As Termine

    Public Overridable Property Tasks As Tasks

End Class
