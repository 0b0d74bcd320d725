Imports HumanResourcesEnums
Imports Models.Cashbook
Imports ViewModels.Services

Namespace Cashbook
  ''' <summary>
  ''' Base of the booking lists; Groupings are the accounts its bookings are grouped by.
  ''' </summary>
  Partial Public MustInherit Class BookingsViewModelBase
    Inherits AutoSaveViewModelBase

    Public Enum Groupings
      CongaAccount
      BookingAccount
    End Enum

    ''' <summary>
    ''' What a booking created in the list is linked to, as each list gives it.
    ''' </summary>
    Public Class BookingContextData
      Public LinkType As BuchungLinkTypen
      Public LinkUID As Guid
      Public PartnerId As Guid?
      Public ProjectId As Guid?
    End Class

    Private ReadOnly _bookingsRepository As IBookingsUnitOfWork
    Protected _selectedMoneyAccount As MoneyAccount

    Protected Sub New(repository As IBookingsUnitOfWork, services As IServicesFactory, commands As ICashbookModuleCommandsFactory)
      _bookingsRepository = ArgumentNull(repository)
      SetServices(services)
    End Sub

    Public MustOverride ReadOnly Property CanCreateBooking As Boolean
    Public MustOverride ReadOnly Property CanCreateBookingsFromTemplate As Boolean
    Protected MustOverride Function GetBookingContextData() As BookingContextData

    Private _allLinkedBookings As IList(Of Booking) = New Booking() {}
    ''' <summary>
    ''' The bookings linked to what the list shows, as the list last loaded them.
    ''' </summary>
    Public ReadOnly Property AllLinkedBookings As IList(Of Booking)
      Get
        Return _allLinkedBookings
      End Get
    End Property

    Protected Sub SetAllLinkedBookings(bookings As IList(Of Booking))
      _allLinkedBookings = If(bookings, New Booking() {})
      OnPropertyChanged(NameOf(AllLinkedBookings))
    End Sub

    Private _moneyAccounts As IList(Of MoneyAccount) = New MoneyAccount() {}
    Public ReadOnly Property MoneyAccounts As IList(Of MoneyAccount)
      Get
        Return _moneyAccounts
      End Get
    End Property

    ''' <summary>
    ''' The account new bookings go to; without one no booking can be created.
    ''' </summary>
    Public Property SelectedMoneyAccount As MoneyAccount
      Get
        Return _selectedMoneyAccount
      End Get
      Set(value As MoneyAccount)
        If Object.Equals(_selectedMoneyAccount, value) Then Return
        _selectedMoneyAccount = value
        OnPropertyChanged()
        OnPropertyChanged(NameOf(CanCreateBooking))
        OnPropertyChanged(NameOf(CanCreateBookingsFromTemplate))
      End Set
    End Property

    ''' <summary>
    ''' Loads the money accounts of the user's business and department up to the user's
    ''' visibility, by account number, and selects the first when none is selected.
    ''' </summary>
    Public Async Function LoadMetadataAsync() As Task
      Dim environment = ServicesFactory?.GetEnvironmentProvider()
      Dim employment = environment?.GetUserEmploymentData()
      If employment Is Nothing Then Return
      Try
        BusyOperations += 1
        Dim query As New DefaultMoneyAccountsQuery({employment.DefaultBusiness}, {employment.DefaultDepartment}, environment.GetVisibilityLevel())
        _moneyAccounts = Await Task.Factory.StartNew(Function() _bookingsRepository.MoneyAccounts.GetAccounts(query).OrderBy(Function(x) x.AccountNumber).ToList)
        OnPropertyChanged(NameOf(MoneyAccounts))
        If _selectedMoneyAccount Is Nothing OrElse Not _moneyAccounts.Any(Function(x) x.AccountUID = _selectedMoneyAccount.AccountUID) Then SelectedMoneyAccount = _moneyAccounts.FirstOrDefault
      Catch ex As Exception
        ServicesFactory?.GetExceptionHandler()?.HandleException(ServicesFactory?.GetLocalizationService()?.ErrorLoadingBookingData, ex, NameOf(LoadMetadataAsync))
      Finally
        BusyOperations -= 1
      End Try
    End Function

  End Class
End Namespace
