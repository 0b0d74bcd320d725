' Exposes the employment SmartDocx command; the document factory returns the same type.
Namespace Documents
    Public Interface ICreateEmploymentSmartDocxCommandComponent

        Function GetCreateEmploymentSmartDocxCommand() As ICreateEmploymentSmartDocxCommand

    End Interface
End Namespace
