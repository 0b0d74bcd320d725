Imports Models.Grouping
Imports Models.Helpdesk.Tickets.LinkContents

Namespace Helpdesk.Tickets

	Partial Public Class TicketItem

		''' <summary>
		''' The contents of a ticket. It takes in the content interfaces that TicketListItem hands to
		''' its detail wrappers, so a ticket fills its contact, context, editor, folder and state data.
		''' </summary>
		Public Interface ITicketContents
			Inherits IContactContent, IContextContent, IEditorContent, IFolderContent, IStateContent

			ReadOnly Property Duration() As TimeSpan
			Property CreatorName() As String
			Property CreatorShortname() As String
			Property TypeId() As Guid?
			Property Count() As Integer
		End Interface

		''' <summary>
		''' The values a ticket is grouped by: date, state, task folder and the general group values.
		''' </summary>
		Public Interface ITicketGroupings
			ReadOnly Property [Date]() As DateTime
			Property Type() As DateGroupingTypes
			Property Id() As Guid?
			Property ParentId() As Guid?
			Property Name() As String
			Property Sort() As Integer
			Property Color() As Integer
			Property Icon() As Byte()
			Property StateName() As String
			Property StateSort() As Integer
			ReadOnly Property TaskFolderId() As Guid?
			Property TaskFolderParentId() As Guid?
			Property TaskFolderName() As String
			Property TaskFolderSort() As Integer
			ReadOnly Property TaskFolderColor() As Integer
			ReadOnly Property TaskFolderIcon() As Byte()
		End Interface

	End Class
End Namespace
