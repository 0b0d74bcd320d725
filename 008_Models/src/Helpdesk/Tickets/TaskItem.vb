Imports Models.Base
Imports Models.Grouping
Imports HumanResourcesEnums
Imports Models.Helpdesk.Tickets.LinkContents

Namespace Helpdesk.Tickets

	''' <summary>
	''' A task row in the same list as tickets, exposing creator, editor, state and type through the
	''' shared content interfaces.
	''' </summary>
	Public Class TaskItem
		Inherits TicketListItem
		Implements ICreatorContent, IEditorContent, IStateContent, ITypeContent


		''' <summary>
		''' Overridden so that each instance reports Kind.Task through the base TicketListItem, with
		''' no stored field behind it.
		''' </summary>
		Public Overrides ReadOnly Property ItemKind As TicketListItem.Kind
			Get
				Return Kind.Task
			End Get
		End Property


		''' <summary>
		''' Task ordering comes straight from Sort.
		''' </summary>
		Public Overrides ReadOnly Property SortId As Integer
			Get
				Return Me.Sort
			End Get
		End Property


		''' <summary>
		''' Sort is the only source of SortId and is not range-checked, so zero and negative values
		''' pass through unchanged.
		''' </summary>
		Public Property Sort As Integer

		''' <summary>
		''' The creator Guid and timestamp are non-nullable, so they default to Guid.Empty and
		''' DateTime.MinValue when unset.
		''' </summary>
		Public Property CreatorId As Guid Implements ICreatorContent.CreatorId
		Public Property CreatorName As String Implements ICreatorContent.CreatorName
		Public Property CreatorShortname As String Implements ICreatorContent.CreatorShortname
		Public Property CreatedAt As DateTime Implements ICreatorContent.CreatedAt

		''' <summary>
		''' Unlike the creator, the editor id is nullable, so Nothing can mean that no editor is
		''' recorded.
		''' </summary>
		Public Property EditorId As Guid? Implements IEditorContent.EditorId
		Public Property EditorName As String Implements IEditorContent.EditorName
		Public Property EditorShortname As String Implements IEditorContent.EditorShortname

		Public Property StateId As Guid? Implements IStateContent.StateId
		''' <summary>
		''' StateColor defaults to 0 even when StateId is Nothing.
		''' </summary>
		Public Property StateColor As Integer Implements IStateContent.StateColor
		Public Property StateIcon As Byte() Implements IStateContent.StateIcon

		Public Property TypeId As Guid? Implements ITypeContent.TypeId
		Public Property TypeIcon As Byte() Implements ITypeContent.TypeIcon


	End Class
End Namespace
