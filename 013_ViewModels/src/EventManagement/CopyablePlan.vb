' Pairs a Plan with selection and employment flags, each freely settable.
Imports Models.Plans

Namespace EventManagement
	Public Class CopyablePlan
		Public Property IsSelected As Boolean
		Public Property UseEmployment As Boolean
		Public Property Plan As Plan
	End Class
End Namespace
