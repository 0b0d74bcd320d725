Imports System.Data.SqlClient
Imports ViewModels.CustomerManagement.Commands

Namespace Customers
''' <summary>
''' Derives the next customer number from the current highest value in kd.Kunden.
''' </summary>
Public Class GenerateCustomerIdCommand : Implements IGenerateCustomerIdCommand

#Region "Private Fields"
    ''' <summary>
    ''' Wird benötigt, um erfragen zu können, welcher Connection-String zur Connection gehört.
    ''' </summary>
    Private _getConnectionString As Func(Of String)

#End Region ' Private Fields

#Region "Constructor"
    Public Sub New(getConnectionString As Func(Of String))
        If getConnectionString Is Nothing Then Throw New ArgumentNullException(NameOf(getConnectionString))
        _getConnectionString = getConnectionString
    End Sub
#End Region ' Constructor

#Region "Generate New Customer Id"
    ''' <summary>
    ''' Ermittelt die nächst höhere freie Kundennummer
    ''' </summary>
    Public Async Function GetCustomerIdAsync() As Task(Of Integer) Implements IGenerateCustomerIdCommand.GetCustomerIdAsync
        ' Hole den höchsten Kunden-Identifizierer
        Const cmdText As String = "SELECT MAX(Kundennummer) FROM kd.Kunden"

        ' The connection string is requested anew on every call.
        Using cn As New SqlConnection(_getConnectionString())
            Await cn.OpenAsync()
            Using cmd As New SqlCommand(cmdText, cn)
                Dim result As Object = Await cmd.ExecuteScalarAsync()
                ' MAX over an empty table yields NULL, so numbering starts at 1.
                If result Is Nothing OrElse result Is DBNull.Value Then Return 1
                ' Example: highest number 41 gives 42.
                Return CInt(result) + 1
            End Using
        End Using
    End Function
#End Region ' Generate New Customer Id

End Class
End Namespace
