' Holds the outcome of one named connection test: descriptive info, a result message and a success
' flag.
Namespace ProductAssistant
  Public Class ConnectionTestResult

#Region " Properties "

    Public Property TestName As String
    Public Property TestInfo As String
    Public Property TestResultMessage As String
    Public Property WasSuccessfull As Boolean

#End Region

  End Class
End Namespace
