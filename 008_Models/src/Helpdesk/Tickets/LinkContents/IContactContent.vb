Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents informations that are needed for a contact.
    ''' </summary>
    Public Interface IContactContent
        Inherits ICustomerContent

        ''' <summary>
        ''' The id of the contact.
        ''' </summary>
        Property ContactId() As Guid?

        ''' <summary>
        ''' The contacts name.
        ''' </summary>
        Property ContactName() As String
    End Interface
End Namespace
