' Assigns one tag to one task by Guid, with Overridable references to both linked objects.
Imports System.ComponentModel.DataAnnotations
Public Class TaskTags

    Public Property ZuordnungUID As System.Guid
    Public Property TaskUID As System.Guid
    Public Property TagUID As System.Guid

    Public Overridable Property Tags As Tags
    Public Overridable Property Tasks As Tasks

End Class
