' Assigns one task to one task set, where Sort orders the entries and Vorselektiert is a flag,
' with references to both sides.
Imports System.ComponentModel.DataAnnotations
Public Class TaskSetTasks

    Public Property ZuweisungUID As System.Guid
    Public Property TaskSetUID As System.Guid
    Public Property TaskUID As System.Guid
    Public Property Sort As Integer
    Public Property Vorselektiert As Boolean

    Public Overridable Property TaskSets As TaskSets
    Public Overridable Property Tasks As Tasks

End Class
