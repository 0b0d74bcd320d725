Namespace Events
    ''' <summary>
    ''' The repository to handle the business cases of an agenda.
    ''' </summary>
    Public Interface IBusinessCasesRepository
        Inherits IRepository
    End Interface
End Namespace
