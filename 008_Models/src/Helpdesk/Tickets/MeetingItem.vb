' A meeting entry in the ticket list. It reports kind Meeting, sorts by its own Sort value, and
' stores its date range, state and customer values itself. Because it implements these three
' content interfaces, the base constructor finds them through GetContent and binds the matching
' data wrappers to this instance, while the other wrappers get no content.
Imports ExtensionMethods
Imports Models.Helpdesk.Tickets.LinkContents

Namespace Helpdesk.Tickets
Public Class MeetingItem
    Inherits TicketListItem
    Implements IDateTimeRangeContent
    Implements IStateContent
    Implements ICustomerContent

    Public Overrides ReadOnly Property ItemKind As Kind
        Get
            Return Kind.Meeting
        End Get
    End Property
    Public Overrides ReadOnly Property SortId As Integer
        Get
            ' SortId mirrors Sort, so assigning Sort changes this item's ordering key.
            Return Sort
        End Get
    End Property
    Public Property Sort As Integer
    Public Property From As Date Implements IDateTimeRangeContent.From
    Public Property Until As Date Implements IDateTimeRangeContent.Until

    Public Sub New()
        ' Passing Nothing makes the base use this instance as both the content source and the
        ' listener owner.
        MyBase.New(Nothing)
    End Sub

    ''' <summary>
    ''' These auto-properties raise no event when set directly; a change made through the base's
    ''' StateData wrapper does raise one.
    ''' </summary>
    Public Property StateId As Guid? Implements IStateContent.StateId
    Public Property StateColor As Integer Implements IStateContent.StateColor
    Public Property StateIcon As Byte() Implements IStateContent.StateIcon
    Public Property CustomerId As Guid? Implements ICustomerContent.CustomerId
    Public Property CustomerName As String Implements ICustomerContent.CustomerName
    Public Property CustomerCode As Integer Implements ICustomerContent.CustomerCode
End Class
End Namespace
