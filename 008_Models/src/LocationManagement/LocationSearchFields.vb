' Holds description, post code and town text plus three Boolean switches named for ignoring
' validity, branch and department filters.
Namespace LocationManagement
  Public Class LocationSearchFields

    Public Property Description As String
    Public Property PostCode As String
    Public Property Town As String
    Public Property IgnoreValidTimeSpan As Boolean
    Public Property IgnoreBranchFilter As Boolean
    Public Property IgnoreDepartmentFilter As Boolean

  End Class

End Namespace
