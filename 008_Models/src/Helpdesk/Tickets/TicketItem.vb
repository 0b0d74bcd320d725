' Represents one ticket row in a ticket list and holds what the list needs to show and group it.
' As a TicketListItem it reports its kind as Ticket and uses Sort as its sort key. Through
' ITicketContents it supplies the creator, editor, state, type, customer, contact, folder, context
' and count data. Through ITicketGroupings it supplies the values used for grouping by date, state
' and task folder. Whether the ticket is open, and how long it ran, are computed from the From and
' Until timestamps rather than stored.
Imports HumanResourcesEnums
Imports Models.Base
Imports Models.Grouping

Namespace Helpdesk.Tickets

	Partial Public Class TicketItem
		Inherits TicketListItem

		Implements TicketItem.ITicketContents, TicketItem.ITicketGroupings


		''' <summary>
		''' Every instance reports Kind.Ticket, whatever its data.
		''' </summary>
		Public Overrides ReadOnly Property ItemKind As TicketListItem.Kind
			Get
				Return Kind.Ticket
			End Get
		End Property

		''' <summary>
		''' The base class's sort key simply passes Sort through, so changing Sort reorders the
		''' ticket in the list.
		''' </summary>
		Public Overrides ReadOnly Property SortId As Integer
			Get
				Return Me.Sort
			End Get
		End Property


#Region "Main Properties"

		Public Property RootId As Guid?

		Public Property Sort As Integer
		Public Property From As DateTime?
		Public Property Until As DateTime?
		''' <summary>
		''' A ticket counts as open as long as Until is unset; From is not checked.
		''' </summary>
		Public ReadOnly Property IsOpen As Boolean
			Get
				Return Not Until.HasValue
			End Get
		End Property

		''' <summary>
		''' Gives Until minus From only when both are set. For example, From 09:00 and Until 10:30
		''' yields 1:30. An open ticket, or one without From, yields Nothing, which becomes
		''' TimeSpan.Zero.
		''' </summary>
		Public ReadOnly Property Duration As TimeSpan Implements ITicketContents.Duration
			Get
				Return If(From.HasValue AndAlso Not IsOpen, Until.Value.Subtract(From.Value), Nothing)
			End Get
		End Property

		Public Property Marker As TaskMarkierungen

		Public Property TicketSearchId As String

		Public Property CreatorId As Guid
		Public Property CreatorName As String Implements ITicketContents.CreatorName
		Public Property CreatorShortname As String Implements ITicketContents.CreatorShortname
		Public Property CreatedAt As DateTime


		Public Property EditorId As Guid? Implements ITicketContents.EditorId
		Public Property EditorName As String Implements ITicketContents.EditorName
		Public Property EditorShortname As String Implements ITicketContents.EditorShortname

		Public Property StateId As Guid? Implements ITicketContents.StateId
		''' <summary>
		''' The Groupable_ properties implement ITicketGroupings members under different names. They
		''' sit beside the ITicketContents values for the same ticket.
		''' </summary>
		Public Property Groupable_StateName As String Implements ITicketGroupings.StateName
		Public Property Groupable_StateSort As Integer Implements ITicketGroupings.StateSort
		Public Property StateIcon As Byte() Implements ITicketContents.StateIcon
		Public Property StateColor As Integer Implements ITicketContents.StateColor

		Public Property TypeId As Guid? Implements ITicketContents.TypeId
		Public Property TypeIcon As Byte()

		Public Property CustomerId As Guid? Implements ITicketContents.CustomerId
		Public Property CustomerName As String Implements ITicketContents.CustomerName
		Public Property CustomerCode As Integer Implements ITicketContents.CustomerCode

		Public Property ContactId As Guid? Implements ITicketContents.ContactId
		Public Property ContactName As String Implements ITicketContents.ContactName


		Public Property FolderId As Guid Implements ITicketContents.FolderId
		Public Property Groupable_TaskFolderParentId As Guid? Implements ITicketGroupings.TaskFolderParentId
		Public Property FolderShortname As String Implements ITicketContents.FolderShortname
		Public Property Groupable_TaskFolderName As String Implements ITicketGroupings.TaskFolderName
		Public Property Groupable_TaskFolderSort As Integer Implements ITicketGroupings.TaskFolderSort


		Public Property ContextId As Guid? Implements ITicketContents.ContextId
		Public Property ContextShortname As String Implements ITicketContents.ContextShortname

		Public Property Count As Integer Implements ITicketContents.Count

#End Region

#Region "ITicketGroupings"


		''' <summary>
		''' When From is unset, DateTime.MinValue is used instead, so date grouping always gets a
		''' value.
		''' </summary>
		Public ReadOnly Property Groupable_Date As DateTime Implements ITicketGroupings.Date
			Get
				Return If(Me.From, DateTime.MinValue)
			End Get
		End Property
		Public Property Groupable_Type As DateGroupingTypes Implements ITicketGroupings.Type
		Public Property Groupable_Id As Guid? Implements ITicketGroupings.Id
		Public Property Groupable_ParentId As Guid? Implements ITicketGroupings.ParentId
		Public Property Groupable_Name As String Implements ITicketGroupings.Name
		Public Property Groupable_Sort As Integer Implements ITicketGroupings.Sort
		Public Property Groupable_Color As Integer Implements ITicketGroupings.Color
		Public Property Groupable_Icon As Byte() Implements ITicketGroupings.Icon
		''' <summary>
		''' These read-only auto-properties have no setter, so only code inside this class can
		''' assign them.
		''' </summary>
		Public ReadOnly Property Groupable_TaskFolderId As Guid? Implements ITicketGroupings.TaskFolderId
		Public ReadOnly Property Groupable_TaskFolderColor As Integer Implements ITicketGroupings.TaskFolderColor
		Public ReadOnly Property Groupable_TaskFolderIcon As Byte() Implements ITicketGroupings.TaskFolderIcon


#End Region

	End Class
End Namespace
