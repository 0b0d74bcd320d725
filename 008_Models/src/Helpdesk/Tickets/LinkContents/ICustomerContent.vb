Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents informations that are needed for a customer.
    ''' </summary>
    Public Interface ICustomerContent

        ''' <summary>
        ''' The id of the customer.
        ''' </summary>
        Property CustomerId() As Guid?

        ''' <summary>
        ''' The customers name.
        ''' </summary>
        Property CustomerName() As String

        ''' <summary>
        ''' The customers code.
        ''' </summary>
        Property CustomerCode() As Integer
    End Interface
End Namespace
