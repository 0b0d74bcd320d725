' Attaches version notes to a task: an optional category, a since-version string, and separate
' customer and internal texts.
Namespace TaskManagement
    Public Class VersionInfo
        Property VersionInfoUID As Guid
        Property TaskUID As Guid
        Property CategoryUID As Guid?
        Property AvailableSinceVersion As String
        Property CustomerInformation As String
        Property InternalInformation As String
    End Class

End Namespace
