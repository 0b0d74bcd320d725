' Holds one contact entry for a customer, keyed by CommunicationUID and tied to a customer and,
' optionally, to a task.
Imports HumanResourcesEnums

Namespace CustomerManagement

    Public Class CustomerCommunication

        Public Property CommunicationUID As Guid
        Public Property CustomerUID As Guid
        Public Property TaskUID As Guid?
        Public Property [Action] As String
        Public Property ContactWay As KontaktwegeEnum
        Public Property Day As DateTime
        Public Property Duration As Decimal
        Public Property Reason As String
        ''' <summary>
        ''' The type's color, name and short name sit flat beside TypeUID, and TypeColor still reads
        ''' 0 when TypeUID is Nothing.
        ''' </summary>
        Public Property TypeUID As Guid?
        Public Property TypeColor As Integer
        Public Property TypeName As String
        Public Property TypeShortname As String

    End Class

End Namespace
