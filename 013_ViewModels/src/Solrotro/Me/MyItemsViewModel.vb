Imports Models.Solrotro
Imports ViewModels.Services

Namespace Solrotro.Me
    ''' <summary>
    ''' A list of the signed-in user's own items on the Me page, loaded by InitializeAsync.
    ''' </summary>
    Public MustInherit Class MyItemsViewModel(Of T)
        Inherits AutoSaveViewModelBase

        Protected ReadOnly Repository As ISolrotroUnitOfWork

        Protected Sub New(repository As ISolrotroUnitOfWork, services As IServicesFactory)
            Me.Repository = ArgumentNull(repository)
            SetServices(services)
        End Sub

        Private _items As IList(Of T) = New T() {}
        Public ReadOnly Property Items As IList(Of T)
            Get
                Return _items
            End Get
        End Property

        Protected MustOverride Function GetItems(employmentId As Guid) As IList(Of T)

        ''' <summary>
        ''' Loads the items; without a signed-in employment nothing is shown.
        ''' </summary>
        Public Async Function InitializeAsync() As Task
            Dim employmentId As Guid
            If Not GetUserEmploymentId(employmentId) Then Return
            Try
                BusyOperations += 1
                _items = Await Task.Factory.StartNew(Function() GetItems(employmentId))
                OnPropertyChanged(NameOf(Items))
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingData)
            Finally
                BusyOperations -= 1
            End Try
        End Function
    End Class
End Namespace
