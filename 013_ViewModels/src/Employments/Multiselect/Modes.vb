' Switches a multiselect list between picking one item and picking several.
Namespace Employments.Multiselect
	Public Enum Modes
		SingleSelect
		MultiSelect
	End Enum
End Namespace
