''' <summary>
''' The JSON modules file of a program: its limits and modules with number, name and value.
''' </summary>
Public Class ModulesFile
    Public Class ModuleEntry
        Public Property Id As Integer
        Public Property Name As String
        Public Property Value As Integer
    End Class

    Public Property Grenzen As List(Of ModuleEntry)
    Public Property Modules As List(Of ModuleEntry)
End Class
