' Presents a ticket as a TicketListItem of kind Ticket with RtfText, folder and context names and
' a tag list, built empty or around a TicketItem handed to the base constructor. Its sort value is
' fixed at 0, and Tags stays Nothing until assigned.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic

Namespace Helpdesk.Tickets
  Public Class TicketDetail
    Inherits TicketListItem

    Property RtfText As String
    Property FolderName As String
    Property ContextName As String
    Property Tags As IList(Of TaskManagement.Tags.Tag)

    Public Overrides ReadOnly Property ItemKind As Kind
      Get
        Return TicketListItem.Kind.Ticket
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

    Public Sub New(ByVal base As TicketItem)
      MyBase.New(base)
    End Sub
  End Class

End Namespace
