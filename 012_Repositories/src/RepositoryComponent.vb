''' <summary>
''' Marks a class as a repository the kernel instantiates and lists the delegate types its
''' constructor expects; the parameterless form requests only a Func(Of Entities), and explicit
''' types replace that default.
''' </summary>
Public Class RepositoryComponent : Inherits Attribute

    Private _neededParameters As New List(Of Type)

    Public Sub New()
        _neededParameters.Add(GetType(Func(Of Lorvator.DataModels.HumanResources.Entities)))
    End Sub

    Public Sub New(ParamArray neededParameters As Type())
        _neededParameters.AddRange(neededParameters)
    End Sub

    Public ReadOnly Property NeededParameters As IReadOnlyCollection(Of Type)
        Get
            Return _neededParameters
        End Get
    End Property
End Class
