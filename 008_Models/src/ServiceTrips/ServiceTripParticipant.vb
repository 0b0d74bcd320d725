' Ties one employment to a service trip through TripUID. It carries the employment's display name,
' icon bytes, participation state and a free-text note.
Namespace ServiceTrips

    Public Class ServiceTripParticipant
        Public Property ParticipantUID As Guid
        Public Property TripUID As Guid
        Public Property EmploymentUID As Guid
        Public Property EmploymentName As String
        Public Property EmploymentIcon As Byte()

        Public Property State As HumanResourcesEnums.DienstfahrtTeilnehmerStatus
        Public Property Note As String
#Region "Not used in Typescript"

#End Region

#Region "Extension Methods"

#End Region
    End Class
End Namespace
