' Holds the two date bounds of a ticket filter as plain properties.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Helpdesk.Tickets
  Public Class TicketFilterParameters
    Property FilterFrom As Date
    Property FilterUntil As Date
  End Class
End Namespace
