' Stand-in for the client library of the time-recording system (Zeiterfassung.DBConnect and the
' HR.Intranet.Server connector and record types), which is not in this repository, nor is the
' system's server. It holds only the members CustomerProjectsViewModel calls; with no
' time-recording server to reach, the connection knows no sprints and no customer projects.

Namespace Zeiterfassung
    ''' <summary>
    ''' A connection to the time-recording system.
    ''' </summary>
    Public Class DBConnect
        Implements IDisposable

        Public Sub New(Optional open As Boolean = True)
        End Sub

        Public Function GetSprints(Optional sprintId As Guid? = Nothing) As IEnumerable(Of HR.Intranet.Server.Interfaces.IHRSprintsNodaTime)
            Return New HR.Intranet.Server.Interfaces.IHRSprintsNodaTime() {}
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace HR.Intranet.Server.BaseClasses
    ''' <summary>
    ''' Base of the records the time-recording system gives, keyed by their id.
    ''' </summary>
    Public MustInherit Class PrimaryKey
        Public Property Id As Guid
    End Class
End Namespace

Namespace HR.Intranet.Server.Interfaces
    Public Interface IHRSprintsNodaTime
        ReadOnly Property Name As String
        ReadOnly Property CustomerProjectUID As Guid
    End Interface

    Public Interface IHRCustomerProjectsNodaTime
        ReadOnly Property Name As String
    End Interface
End Namespace

Namespace HR.Intranet.Server
    ''' <summary>
    ''' Reads a company's records through a connection.
    ''' </summary>
    Public Class CompanyConnectorNodaTime
        Public Function GetCustomerProjects(client As Zeiterfassung.DBConnect, Optional customerProjectId As Guid? = Nothing) As ICollection
            Return New BaseClasses.PrimaryKey() {}
        End Function
    End Class
End Namespace
