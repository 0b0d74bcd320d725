' Returns the Types of one TypTypen kind, with exclude carrying Guid ids to keep out of the
' result.
Imports System.Collections.Generic
Imports Models.Common

Namespace Common.Commands
    Public Interface ISelectTypesCommand

        Function GetTypes(ByVal type As HumanResourcesEnums.TypTypen, ByVal exclude As IEnumerable(Of Guid)) As IEnumerable(Of Models.Common.Type)

    End Interface
End Namespace
