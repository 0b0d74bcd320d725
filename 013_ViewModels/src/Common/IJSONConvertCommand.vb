' Serializes any object to a JSON string and deserializes JSON back into the type T.
Namespace Common
    Public Interface IJSONConvertCommand

        Function Serialize(ByVal data As Object) As String

        Function Deserialize(Of T)(ByVal json As String) As T

    End Interface
End Namespace
