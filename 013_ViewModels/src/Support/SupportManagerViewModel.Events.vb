Imports Models.Support

Namespace Support
    Partial Public Class SupportManagerViewModel
        ''' <summary>
        ''' Asks the view to select the given entry in its grid.
        ''' </summary>
        Public Delegate Sub SelectSupportEntryinGridEventHandler(sender As Object, entry As SupportEntry)
    End Class
End Namespace
