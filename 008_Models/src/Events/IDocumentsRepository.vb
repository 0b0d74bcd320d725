Namespace Events
    ''' <summary>
    ''' The repository to handle the documents of an agenda.
    ''' </summary>
    Public Interface IDocumentsRepository
        Inherits IRepository
    End Interface
End Namespace
