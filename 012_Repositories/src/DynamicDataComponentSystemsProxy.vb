' Backs a dynamically implemented interface with a repository factory. Reading a property returns
' the repository for the property's declared type, while setting properties and events is refused.
' A save builds one context from the context factory, lets the repository factory write its
' pending changes into it, commits, and then clears those changes. Registered view models call
' back into this same save.
Imports DynamicInterfaceProxy

''' <summary>
''' Implements interface members dynamically. Property reads return repositories, and
''' SaveChanges and ClearChanges calls are routed to the factory. The view models handed to
''' AddSubRepositories pass their saves to it.
''' </summary>
Public Class DynamicDataComponentSystemsProxy
    Inherits DynamicProxy
    Implements ViewModels.IAutoSaveListener

#Region "Private Fields"

    Private _repositorieFactory As DCS.RepositoryFactory
    Private _contextFactory As DataComponentContextFactory

#End Region

#Region "Create"

    Public Sub New(ContextFactory As DataComponentContextFactory, Repositories As DCS.RepositoryFactory)

        If Repositories Is Nothing Then Throw New ArgumentNullException(NameOf(Repositories))

        _repositorieFactory = Repositories
        _contextFactory = ContextFactory

    End Sub

#End Region

#Region "Methods"

    Protected Overrides Function TrySetMember(interfaceType As Type, name As String, value As Object) As Boolean
        Return False
    End Function


    Protected Overrides Function TryGetMember(interfaceType As Type,
                                              name As String,
                                              ByRef result As Object) As Boolean

        ' An unknown interface type or property name gives Nothing here, and the read is reported
        ' as unhandled.
        Dim resultType = interfaceType?.GetProperty(name)?.PropertyType

        If resultType Is Nothing Then
            result = Nothing
            Return False
        End If

        ' Each property read asks the factory again for the repository of that type.
        result = _repositorieFactory.GetRepository(resultType)

        Return True
    End Function


    Protected Overrides Function TryInvokeMember(interfaceType As Type, name As String, args() As Object, ByRef result As Object) As Boolean
        ' Methods are matched by name alone; only AddSubRepositories reads its argument, and result is left unset.
        Select Case name
            Case "ClearChanges"
                ClearChanges()

                Return True
            Case "SaveChanges"
                SaveChanges()

                Return True
            Case "AddSubRepositories"
                ' args(0) must be a sequence. Entries that are not an AutoSaveViewModelBase are
                ' skipped, and the rest get this proxy as a listener.
                For Each viewModel In CType(args(0), IEnumerable(Of Object))
                    TryCast(viewModel, ViewModels.AutoSaveViewModelBase)?.AddListener(Me)
                Next

                Return True
            Case Else
                Return False
        End Select
    End Function


    Public Sub SaveChanges() Implements ViewModels.IAutoSaveListener.SaveChanges

        Using context = _contextFactory.CreateContext()
            _repositorieFactory?.SaveChanges(context)
            ' The commit follows the factory's writes into the same context. ClearChanges runs
            ' only after the commit succeeds, so a failed commit keeps the pending changes.
            context.EntitiesContext.SaveChanges()
            ClearChanges()
        End Using

    End Sub


    Public Sub ClearChanges()
        _repositorieFactory.ClearChanges()
    End Sub


    Protected Overrides Function TrySetEvent(interfaceType As Type, name As String, value As Object) As Boolean
        Return False
    End Function


#End Region

End Class
