' Written by the 013 helper because 013's IGroupServiceFactory, which every view model reaches
' through IServicesFactory, names these two and no 008 file declares them yet: only what 013
' calls. The 008 owner may move them beside the other groupables.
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
