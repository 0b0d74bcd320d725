' Converts values of the one System.Type it reports to strings and back.
Namespace Common
    Public Interface IOneTypeObjectConverterWrapper
        ReadOnly Property Type As System.Type
        Function FromString(ByVal str As String) As Object
        Function ToString(ByVal obj As Object) As String
    End Interface
End Namespace
