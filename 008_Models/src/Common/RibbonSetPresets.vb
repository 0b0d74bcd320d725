' Holds only the identifier of one setting, as a Guid.
Namespace Common

	Public Class RibbonSetPresets
		Public Property SettingUID As Guid
	End Class

End Namespace
