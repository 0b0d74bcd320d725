' Presents a task as a TicketListItem of kind Task with an added RtfText string, built empty or
' around a TaskItem handed to the base constructor; its sort value is fixed at 0.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Helpdesk.Tickets
  Public Class TaskDetail
    Inherits TicketListItem

    Property RtfText As String

    Public Overrides ReadOnly Property ItemKind As Kind
      Get
        Return TicketListItem.Kind.Task
      End Get
    End Property

    Public Overrides ReadOnly Property SortId As Integer
      Get
        Return 0
      End Get
    End Property


    Public Sub New()
      MyBase.New(Nothing)
    End Sub

    Public Sub New(ByVal base As TaskItem)
      MyBase.New(base)
    End Sub
  End Class

End Namespace
