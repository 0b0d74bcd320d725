' Displays contact information for the employment with the given id.
Namespace Employments.Commands
    Public Interface IShowContactInfoCommand

        Sub ShowContactInfo(employmentId As Guid)

    End Interface
End Namespace
