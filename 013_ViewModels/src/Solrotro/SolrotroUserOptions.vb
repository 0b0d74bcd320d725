' Holds a user's default smart view and default bucket for each of four areas: projects, sprints,
' teams and employments. Each area property starts as a new, empty options object, so its
' sub-properties can be read without a null check unless a caller replaces it.
Namespace Solrotro
    Public Class SolrotroUserOptions
        Public Property Project As New ProjectOptions
        Public Property Sprint As New SprintOptions
        Public Property Teams As New TeamOptions
        Public Property Employment As New EmploymentOptions

        Public Class ProjectOptions
            ''' <summary>
            ''' Nullable, so Nothing means no default has been chosen.
            ''' </summary>
            Public Property DefaultSmartView As Guid?
            Public Property DefaultBucket As Guid?
        End Class
        Public Class SprintOptions
            Public Property DefaultSmartView As Guid?
            Public Property DefaultBucket As Guid?
        End Class
        Public Class TeamOptions
            Public Property DefaultSmartView As Guid?
            Public Property DefaultBucket As Guid?
        End Class
        Public Class EmploymentOptions
            Public Property DefaultSmartView As Guid?
            Public Property DefaultBucket As Guid?
        End Class
    End Class
End Namespace
