' Provides a shared module identifier value for other code to reference.
Imports System.Data.Entity

Public Class SupportedModules

''' <summary>
''' Shared ReadOnly, so the value 1 cannot be reassigned after initialization.
''' </summary>
Public Shared ReadOnly Reservierungen As Integer = 1

End Class
