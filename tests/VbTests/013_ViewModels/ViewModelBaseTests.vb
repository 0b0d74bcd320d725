Imports ViewModels
Imports Xunit

Public Class ViewModelBaseTests

    ''' <summary>
    ''' A minimal autosaving view model that gives the tests access to the base class's protected
    ''' members.
    ''' </summary>
    Private Class ListViewModel
        Inherits AutoSaveViewModelBase

        Private _name As String
        ''' <summary>
        ''' The attribute ties Name to the list id "Names", which the first test expects in a
        ''' ListContentChanged event when Name is set.
        ''' </summary>
        <ListContent("Names")>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
                ' Called without a name, and the test receives "Name" as the changed property.
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Marks Child as a view model whose saves are passed on through this one.
        ''' </summary>
        <UseForAutoSaving>
        Public ReadOnly Property Child As ListViewModel

        ''' <summary>
        ''' Only a parent made with withChild gets a child; AddListeners runs after Child is set, so
        ''' the marked property already holds a view model.
        ''' </summary>
        Public Sub New(Optional withChild As Boolean = False)
            If withChild Then
                Child = New ListViewModel()
                AddListeners()
            End If
        End Sub

        ''' <summary>
        ''' Marks changes, then asks for a save, which reaches the listeners only when autosave is
        ''' on.
        ''' </summary>
        Public Sub Edit()
            HasChanges = True
            OnSaveChanges()
        End Sub

        ''' <summary>
        ''' The services must be set before HandleException, since the test's handler is obtained
        ''' from that factory.
        ''' </summary>
        Public Sub Fail(services As ViewModels.Services.IServicesFactory, failure As Exception)
            SetServices(services)
            HandleException(failure)
        End Sub
    End Class

    Private Class SaveCounter
        Implements IAutoSaveListener
        Public Saves As Integer
        Public Sub SaveChanges() Implements IAutoSaveListener.SaveChanges
            Saves += 1
        End Sub
    End Class

    <Fact>
    Public Sub ViewModelBase_NotifiesChangesAndListContent()
        Dim vm As New ListViewModel()
        Dim events As New List(Of String)
        AddHandler vm.PropertyChanged, Sub(s, e) events.Add(e.PropertyName)
        AddHandler vm.ListContentChanged, Sub(s, id) events.Add("list " & id)
        vm.Name = "Anna"
        vm.HasChanges = True
        vm.HasChanges = True
        ' The list event comes before Name's PropertyChanged, and setting HasChanges to the value
        ' it already has raises nothing more.
        Assert.Equal({"list Names", "Name", "HasChanges"}, events)
    End Sub

    <Fact>
    Public Sub ViewModelBase_IsBusyWhileOperationsRun()
        Dim vm As New ListViewModel()
        Dim busyChanges = 0
        AddHandler vm.IsBusyChanged, Sub(s) busyChanges += 1
        ' Two overlapping operations: the counter goes from 0 to 2.
        vm.BusyOperations += 1
        vm.BusyOperations += 1
        Assert.True(vm.IsBusy)
        vm.BusyOperations -= 1
        ' One operation is still running, so the view model is not yet free.
        Assert.False(vm.IsNotBusy)
        vm.BusyOperations -= 1
        Assert.False(vm.IsBusy)
        Assert.True(vm.IsNotBusy)
        ' The event fires only when the counter leaves 0 and when it returns to 0, not on the
        ' steps 1 to 2 or 2 to 1.
        Assert.Equal(2, busyChanges)
    End Sub

    <Fact>
    Public Sub AutoSaveViewModelBase_PassesSavesUpToTheView()
        Dim vm As New ListViewModel(withChild:=True)
        Dim view As New SaveCounter()
        ' Before any listener is added, this edit is not counted by the view.
        vm.Edit()
        Assert.False(vm.UseAutoSave)
        vm.AddListener(view)
        Assert.True(vm.UseAutoSave)
        ' The child's save is passed up through the parent, giving one save; the parent's own edit
        ' gives the second.
        vm.Child.Edit()
        vm.Edit()
        Assert.Equal(2, view.Saves)
    End Sub

    <Fact>
    Public Sub ViewModelBase_HandsTheCaughtExceptionToTheHandler()
        Dim handled As Object = Nothing
        ' Records the first Exception among the arguments the view model passes.
        Dim handler = New InterfaceFake(Of ViewModels.Services.IExceptionHandler)().Answer("HandleException", Function(args) As Object
                                                                                                                handled = args.OfType(Of Exception)().FirstOrDefault()
                                                                                                                Return Nothing
                                                                                                            End Function).Instance
        Dim services = New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Answer("GetExceptionHandler", Function(args) handler).Instance
        Dim failure As New InvalidOperationException("Verbindung verloren")
        Dim vm As New ListViewModel()
        vm.Fail(services, failure)
        ' The handler receives the same exception instance that was thrown.
        Assert.Same(failure, handled)
    End Sub

    <Fact>
    Public Sub ViewModelBase_WeeksRunFromMondayToSunday()
        ' A Sunday evening maps to the Monday six days before, with the time of day dropped; that
        ' Monday maps to the Sunday six days later.
        Assert.Equal(New Date(2026, 11, 30), ViewModelBase.GetFirstDayOfWeek(New Date(2026, 12, 6, 18, 0, 0)))
        Assert.Equal(New Date(2026, 12, 6), ViewModelBase.GetLastDayOfWeek(New Date(2026, 11, 30)))
        ' Keeps the first four characters.
        Assert.Equal("Fehl", ViewModelBase.GetCuttedString("Fehlzeit", 4))
    End Sub

End Class
