' Adapts a Grouping.IGroupable into a TicketListItem of kind Group, copying id, parent id and name
' once while keeping the source for its live sort value.
Option Strict On
Option Explicit On
Option Infer Off

Imports System

Namespace Helpdesk.Tickets
  Public Class GroupableItem
    Inherits TicketListItem

    Private groupable As Grouping.IGroupable

    Shared Function Create(ByVal groupable As Grouping.IGroupable) As GroupableItem
      Return New GroupableItem(groupable)
    End Function


    Public Overrides ReadOnly Property ItemKind As Kind
      Get
        Return TicketListItem.Kind.Group
      End Get
    End Property

    Public Overrides ReadOnly Property SortId As Integer
      Get
        ' Read from the source on each call; the parameterless constructor leaves the source
        ' Nothing, which gives 0.
        Return If(groupable?.Groupable_Sort, 0)
      End Get
    End Property


    Public Sub New()
      MyBase.New(Nothing)
    End Sub

    Public Sub New(ByVal groupable As Grouping.IGroupable)
      MyBase.New(Nothing)
      Me.groupable = groupable
      ' A source without an id gets a fresh Guid, so two items built from the same id-less source
      ' differ; a missing parent id becomes Guid.Empty.
      Id = groupable.Groupable_Id.GetValueOrDefault(Guid.NewGuid())
      ParentId = groupable.Groupable_ParentId.GetValueOrDefault(Guid.Empty)
      Titel = groupable?.Groupable_Name
    End Sub

    Public Property Count As Integer
    Public Property Duration As TimeSpan


  End Class
End Namespace
