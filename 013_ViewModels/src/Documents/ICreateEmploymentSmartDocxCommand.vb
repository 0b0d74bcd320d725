' Creates a SmartDocx document for an employment id and returns a Boolean outcome.
Namespace Documents
    Public Interface ICreateEmploymentSmartDocxCommand

        Function CreateDocument(employmentId As Guid) As Boolean

    End Interface
End Namespace
