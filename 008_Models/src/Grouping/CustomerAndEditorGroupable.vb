Namespace Grouping

	''' <summary>
	''' Grouping by customer; the customer code is the group's sort key.
	''' </summary>
	Public Interface ICustomerGroupable : Inherits IGroupable
		ReadOnly Property Groupable_CustomerId() As Guid?
		ReadOnly Property Groupable_CustomerName() As String
		ReadOnly Property Groupable_CustomerCode() As Integer
	End Interface

	''' <summary>
	''' Grouping by editor.
	''' </summary>
	Public Interface IEditorGroupable : Inherits IGroupable
		ReadOnly Property Groupable_EditorId() As Guid?
		ReadOnly Property Groupable_EditorName() As String
	End Interface

End Namespace
