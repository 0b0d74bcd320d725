' Defines exceptions for a repository that cannot be found or created, each building its Message
' from the repository type when it is read.
Namespace DCS

    Public Class RepositoryNotFoundException(Of TRepository)
        Inherits Exception

        Public Sub New()

        End Sub

        Public Overrides ReadOnly Property Message As String
            Get
                ' The type comes from the class's type argument, so the constructor takes nothing.
                Return $"Repository not found: ({GetType(TRepository).FullName})"
            End Get
        End Property

    End Class

    Public Class CreateRepositoryException
        Inherits Exception

#Region "Private Fields"

        Private _type As Type

#End Region

#Region "Create"

        Public Sub New(Type As Type)
            _type = Type
        End Sub

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property Message As String
            Get
                ' A Nothing type is accepted, and the parentheses are then left empty.
                Return $"Repository not found: ({_type?.FullName})"
            End Get
        End Property

#End Region

    End Class
End Namespace
