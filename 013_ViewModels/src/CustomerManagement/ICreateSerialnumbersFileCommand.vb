' Builds a file from a sequence of Serialnumber items with an IEnumNamesService and returns a
' String.
Imports System.Collections.Generic
Imports Models.CustomerManagement
Imports ViewModels.Services

Namespace CustomerManagement
    Public Interface ICreateSerialnumbersFileCommand

        Function CreateFile(numbers As IEnumerable(Of Serialnumber), enumNames As IEnumNamesService) As String

    End Interface
End Namespace
