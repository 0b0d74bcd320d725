Namespace CustomerManagement.ProcessList
Public Class Process
	Public Property CustomerUID As Guid
	Public Property CustomerName As String
	Public Property Day As DateTime
	Public Property PaidAt As DateTime?
	Public Property ProcessId As String
	Public Property ProcessUID As Guid
	Public Property StateIcon As Byte()
	Public Property StateName As String
	Public Property Type As HumanResourcesEnums.Vorgangstypen

	''' <summary>
	''' The process types the open processes list names beside Vorgangstypen: a cancelled process
	''' is a type of its own, the next value after Nachlass.
	''' </summary>
	Public Enum Types
		Canceled = HumanResourcesEnums.Vorgangstypen.Nachlass + 1
	End Enum

	''' <summary>
	''' Unlike Contact.CopyFrom, this has no Nothing check, so a Nothing source throws. ProcessUID
	''' is copied as well.
	''' </summary>
	Public Sub CopyFrom(other As Process)
		Me.CustomerUID = other.CustomerUID
		Me.CustomerName = other.CustomerName
		Me.Day = other.Day
		Me.PaidAt = other.PaidAt
		Me.ProcessId = other.ProcessId
		Me.ProcessUID = other.ProcessUID
		' Both records share one byte array afterwards; it is not cloned.
		Me.StateIcon = other.StateIcon
		Me.StateName = other.StateName
		Me.Type = other.Type
	End Sub

End Class
End Namespace
