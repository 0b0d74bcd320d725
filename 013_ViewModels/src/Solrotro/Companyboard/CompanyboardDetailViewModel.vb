Imports HumanResourcesEnums
Imports Models.Solrotro.Companyboard
Imports DevExpressHelpers
Imports ViewModels.Services

Namespace Solrotro.Companyboard
	''' <summary>
	''' ViewModel für die Detailanzeige einer Anstellung.
	''' </summary>
	Partial Public Class CompanyboardDetailViewModel
		Inherits ViewModelBase

		Private _repository As ICompanyboardRepository
		Private _services As IServicesFactory
		Private _commands As ISolrotroCommandFactory

		''' <summary>
		''' Only the repository is required. Services and commands may be Nothing, so every use of
		''' them goes through ?.
		''' </summary>
		Public Sub New(
			repository As ICompanyboardRepository,
			Optional services As IServicesFactory = Nothing,
			Optional commands As ISolrotroCommandFactory = Nothing)
			If Nothing Is repository Then
				Throw New ArgumentNullException("repository")
			End If

			_repository = repository
			_services = services
			_commands = commands
		End Sub

		Public Function GetCountryCodeName(countryCode As Ländercodes) As String
			' Returns Nothing when there is no services factory or no enum name service.
			Return _services?.GetEnumNamesService()?.GetName(countryCode)
		End Function

		''' <summary>
		''' Die Anstellung, für die die Detailanzeige erfolgen soll.
		''' </summary>
		Public Property Employment As DetailEmployment
			Get
				Return _employment
			End Get
			Set(value As DetailEmployment)
				' Setting the same employment again raises no notifications.
				If Not Object.Equals(_employment, value) Then
					_employment = value

					OnPropertyChanged(NameOf(Employment))

					' The derived properties read _employment directly, so each must be announced
					' here. Otherwise bindings keep showing the previous employment.
					OnPropertyChanged(NameOf(Name))
					OnPropertyChanged(NameOf(Color))
					OnPropertyChanged(NameOf(BusinessName))
					OnPropertyChanged(NameOf(DepartmentName))
					OnPropertyChanged(NameOf(Image))
					OnPropertyChanged(NameOf(ContactWays))
					OnPropertyChanged(NameOf(Addresses))
				End If
			End Set
		End Property
		Private _employment As DetailEmployment
		''' <summary>
		''' Der Name der aktuell <see ref="Employment">gesetzten</see> Anstellung. <see langword="Nothing"/> oder 
		''' Leerstring, wenn die Anstellung keinen Namen hat.
		''' </summary>
		Public ReadOnly Property Name As String
			Get
				Return _employment?.Name
			End Get
		End Property
		''' <summary>
		''' Die Farbe für die Anzeige von <see ref="Name">Name</see> der aktuellen <see ref="Employment">Anstellung</see>. 
		''' (Noch) nicht definiert, wenn der Wert unter 0 liegt.
		''' </summary>
		Public ReadOnly Property Color As Integer
			Get
				' -1 when no employment is set, which the summary treats as not defined.
				Return If(_employment?.Color, -1)
			End Get
		End Property
		''' <summary>
		''' Die Firma der aktuell <see ref="Employment">gesetzten</see> Anstellung.
		''' </summary>
		Public ReadOnly Property BusinessName As String
			Get
				Return _employment?.BusinessName
			End Get
		End Property
		''' <summary>
		''' Die Abteilung der aktuell <see ref="Employment">gesetzten</see> Anstellung.
		''' </summary>
		Public ReadOnly Property DepartmentName As String
			Get
				Return _employment?.DepartmentName
			End Get
		End Property
		''' <summary>
		''' Das Bild der aktuell <see ref="Employment">gesetzten</see> Anstellung.
		''' </summary>
		Public ReadOnly Property Image As Byte()
			Get
				' Nothing when no employment is set or it has no picture.
				Return If(_employment?.Icon, Nothing)
			End Get
		End Property

		''' <summary>
		''' Die Kommunikationswege der aktuell <see ref="Employment">gesetzten</see> Anstellung.
		''' </summary>
		Public ReadOnly Property ContactWays As IList(Of ContactWay)
			Get
				' An empty array instead of Nothing, so bindings always get a list. The array has
				' a fixed size, so callers must not add to it.
				Return If(_employment?.ContactWays, New ContactWay() {})
			End Get
		End Property

		''' <summary>
		''' Die Adressen der aktuell <see ref="Employment">gesetzten</see> Anstellung.
		''' </summary>
		Public ReadOnly Property Addresses As IList(Of Address)
			Get
				Return If(_employment?.Addresses, New Address() {})
			End Get
		End Property

		Public Sub HandleSelectedEmploymentChanged(sender As Object, employment As ListEmployment)
			TryLoadEmploymentDetail(employment)
		End Sub

		''' <summary>
		''' Ruft die Detailinformation der ausgewählten Anstellung ab.
		''' </summary>
		Private Async Sub TryLoadEmploymentDetail(listEmployment As ListEmployment)
			Await LoadEmploymentDetailAsync(listEmployment)
		End Sub

		Public Property IsLoadingEmploymentDetail As Boolean
			Get
				Return _isLoadingEmploymentDetail
			End Get
			Set(value As Boolean)
				If _isLoadingEmploymentDetail <> value Then
					_isLoadingEmploymentDetail = value
					OnPropertyChanged(NameOf(IsLoadingEmploymentDetail))
				End If
			End Set
		End Property
		Private _isLoadingEmploymentDetail As Boolean
		Private _loadVersion As Integer

		''' <summary>
		''' Ruft die Detailinformation der ausgewählten Anstellung ab.
		''' </summary>
		Private Async Function LoadEmploymentDetailAsync(listEmployment As ListEmployment) As Task
			_loadVersion += 1
			Dim version As Integer = _loadVersion
			Try
				IsLoadingEmploymentDetail = True

				BusyOperations += 1

				If listEmployment IsNot Nothing Then
					' Read on the calling thread before the background task starts. Without an
					' environment provider it falls back to the enum's default value.
					Dim visibilityLevel As Sichtbarkeitslevel = (_services?.GetEnvironmentProvider()?.GetVisibilityLevel()).GetValueOrDefault()
					' The repository call runs as a separate task. The assignment after Await
					' resumes in the caller's context, so the notifications are raised there.
					Dim detail As DetailEmployment = Await Task.Factory.StartNew(Function() _repository.GetEmploymentDetail(listEmployment, visibilityLevel))
					If version = _loadVersion Then
						Employment = detail
					End If
				Else
					' Clearing the selection clears the details.
					Employment = Nothing
				End If

			Catch ex As Exception
				' On failure the previous Employment stays set. The error is reported only when
				' services, a handler and a localization service exist.
				_services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingEmployment, ex, NameOf(LoadEmploymentDetailAsync))
			Finally
				' Runs on success and failure, so the busy flag is reset once the latest load ends and
				' BusyOperations stays balanced with the increment above.
				If version = _loadVersion Then IsLoadingEmploymentDetail = False

				BusyOperations -= 1
			End Try
		End Function
	End Class
End Namespace
