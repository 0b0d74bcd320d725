' Decides whether a plan may be deleted by counting rows that still refer to its id in three
' tables, over a plain SqlConnection built from the supplied connection string. Negative answers
' are cached in a set shared by all instances, so a plan found undeletable is not queried again
' for the life of the process, while deletable plans are rechecked on every call.
Option Strict On
Option Explicit On

Imports ViewModels.Plans.Commands
Imports System.Data.SqlClient

Namespace Plans
    Public Class CheckIfPlanIsDeletableCommand
        Implements ICheckIfPlanIsDeletableCommand

        Private _getConnectionString As Func(Of String)
        Private Shared ReadOnly _undeletablePlans As New HashSet(Of Guid)

        Public Sub New(getConnectionString As Func(Of String))
            If getConnectionString Is Nothing Then Throw New ArgumentNullException(NameOf(getConnectionString))
            _getConnectionString = getConnectionString
        End Sub


        Public Function IsPlanDeletable(planId As Guid) As Boolean Implements ICheckIfPlanIsDeletableCommand.IsPlanDeletable
            If _undeletablePlans.Contains(planId) Then Return False
            Dim isDeletable = IsPlanDeletable(planId, _getConnectionString.Invoke())
            ' Only False is cached; a True answer is queried afresh on the next call.
            If isDeletable = False Then _undeletablePlans.Add(planId)
            Return isDeletable
        End Function

        Private Shared Function IsPlanDeletable(planId As Guid, conString As String) As Boolean
            Using connection As SqlConnection = New SqlConnection(conString)
                connection.Open()
                Dim sql = "SELECT COUNT(ZeitUID) FROM ADR_Zeiten WHERE PlanUID=@planId"
                Using command As New SqlCommand(sql, connection)
                    ' The one @planId parameter serves all three queries since only CommandText
                    ' changes, and the first non-zero count returns False without running the
                    ' rest.
                    command.Parameters.AddWithValue("@planId", planId)
                    If CInt(command.ExecuteScalar()) > 0 Then Return False
                    command.CommandText = "SELECT COUNT(TauschUID) FROM TauschHistorie WHERE PlanUID=@planId"
                    If CInt(command.ExecuteScalar()) > 0 Then Return False
                    command.CommandText = "SELECT COUNT(EinsatzübernahmeUID) FROM Einsatzübernahmen WHERE EinsatzUID=@planId"
                    Return CInt(command.ExecuteScalar()) = 0
                End Using
            End Using
        End Function
    End Class
End Namespace
