' Presents one location at a time for editing, on top of a repository that loads, tracks and saves
' locations. A search fills Locations from the repository on a background task, and choosing an
' entry sets SelectedLocation, which re-raises change notifications for every field property. Each
' field property reads from and writes to the selected Location directly, then sets HasChanges,
' which passes the edited location to the repository's MarkAsChanged. A private fill-mode flag
' blocks HasChanges while a selection switch is in progress. Add, delete and save act on the
' repository and the displayed list together, and saving clears HasChanges.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports Models.LocationManagement
Imports ExtensionMethods.Extensions

Namespace LocationManagement

  Partial Public Class SelectLocationViewModel
    Inherits ViewModelBase


    ''' <summary>
    ''' Receives every Add, Delete, MarkAsChanged, SaveChanges and GetLocations call; the
    ''' constructor rejects Nothing, so it is always set.
    ''' </summary>
    Private _repository As ILocationsRepository

    ''' <summary>
    ''' Branch and department ids passed to each GetLocations call; a Nothing argument becomes an
    ''' empty array, so the repository never gets Nothing here.
    ''' </summary>
    Private ReadOnly _filterbranches As IEnumerable(Of Guid)
    Private ReadOnly _filterDepartments As IEnumerable(Of Guid)

    Public Sub New(ByVal repository As ILocationsRepository, ByVal branches As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid))
      If repository Is Nothing Then Throw New ArgumentNullException("repository")
      _repository = repository

      _filterbranches = If(branches, New Guid() {})
      _filterDepartments = If(departments, New Guid() {})

      ' Runs outside fill mode with the flag already False and a False value, so it raises no
      ' notification and calls no MarkAsChanged.
      HasChanges = False
    End Sub

    ''' <summary>
    ''' True only while the SelectedLocation setter raises its notifications; HasChanges ignores
    ''' writes while it is set.
    ''' </summary>
    Private _fillMode As Boolean


    Private _locations As ObservableCollection(Of Location)
    Public Property Locations As ObservableCollection(Of Location)
      Get
        Return _locations
      End Get
      Private Set(value As ObservableCollection(Of Location))
        ' Replacing the collection notifies the view, but SelectedLocation is left as it was.
        If Not Equals(_locations, value) Then
          _locations = value
          OnPropertyChanged("Locations")
        End If
      End Set
    End Property

    Private _selectedLocation As Location
    Public Property SelectedLocation As Location
      Get
        Return _selectedLocation
      End Get
      Set(ByVal value As Location)

        ' Reselecting the same instance returns early, so no notifications are raised and
        ' IsLocationSelected keeps its value.
        If Equals(_selectedLocation, value) Then Return

        ' While fill mode is on, any setter reached from a PropertyChanged handler during this
        ' notification burst cannot set HasChanges or call MarkAsChanged. Finally turns fill mode
        ' off even if a handler throws.
        Try
          _fillMode = True

          _selectedLocation = value
          OnPropertyChanged("SelectedLocation")
          OnPropertyChanged("Description")
          OnPropertyChanged("Acronym")
          OnPropertyChanged("SortId")
          OnPropertyChanged("Color")
          OnPropertyChanged("Street")
          OnPropertyChanged("PostCode")
          OnPropertyChanged("Town")
          OnPropertyChanged("ValidFrom")
          OnPropertyChanged("ValidUntil")
          OnPropertyChanged("MaxGuests")
          OnPropertyChanged("Partner")
          OnPropertyChanged("ContactName")
          OnPropertyChanged("ContactTelephone")
          OnPropertyChanged("RemarkGuests")
          OnPropertyChanged("RemarkEmployees")
          OnPropertyChanged("Note")
          OnPropertyChanged("Latitude")
          OnPropertyChanged("Longitude")
          OnPropertyChanged("AddressLine")

        Finally
          _fillMode = False
        End Try

        ' Runs after fill mode ends, so bindings on IsLocationSelected see the new selection
        ' already in place; clearing the selection sets it to False.
        IsLocationSelected = (value IsNot Nothing)
      End Set
    End Property

    Private _isLocationSelected As Boolean
    Public Property IsLocationSelected As Boolean
      Get
        Return _isLocationSelected
      End Get
      Set(ByVal value As Boolean)
        _isLocationSelected = value
        OnPropertyChanged("IsLocationSelected")
      End Set
    End Property

    Private _hasChanges As Boolean

    Public Property Description As String
      Get
        Return SelectedLocation?.Description
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(Description, value) Then
          SelectedLocation.Description = value
          OnPropertyChanged("Description")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property Acronym As String
      Get
        Return SelectedLocation?.Acronym
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(Acronym, value) Then
          SelectedLocation.Acronym = value
          OnPropertyChanged("Acronym")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property SortId As Integer
      Get
        ' With no selection the numeric getters fall back to a default: 0 here and for MaxGuests,
        ' -1 for Color, 0.0 for the coordinates.
        Return If(SelectedLocation?.SortId, 0)
      End Get
      Set(ByVal value As Integer)
        ' Equals boxes both Integers and compares their values, so writing back the current number
        ' changes nothing.
        If SelectedLocation IsNot Nothing AndAlso Not Equals(SortId, value) Then
          SelectedLocation.SortId = value
          OnPropertyChanged("SortId")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property Color As Integer
      Get
        Return If(_selectedLocation?.Color, -1)
      End Get
      Set(ByVal value As Integer)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(Color, value) Then
          SelectedLocation.Color = value
          OnPropertyChanged("Color")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property Street As String
      Get
        Return SelectedLocation?.Street
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(Street, value) Then
          SelectedLocation.Street = value
          OnPropertyChanged("Street")
          ' Street, PostCode and Town also notify AddressLine, because that property is built from
          ' these three.
          OnPropertyChanged("AddressLine")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property PostCode As String
      Get
        Return SelectedLocation?.PostCode
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(PostCode, value) Then
          SelectedLocation.PostCode = value
          OnPropertyChanged("PostCode")
          OnPropertyChanged("AddressLine")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property Town As String
      Get
        Return SelectedLocation?.Town
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(Town, value) Then
          SelectedLocation.Town = value
          OnPropertyChanged("Town")
          OnPropertyChanged("AddressLine")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property ValidFrom As Date?
      Get
        Return SelectedLocation?.ValidFrom
      End Get
      Set(ByVal value As Date?)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(ValidFrom, value) Then
          SelectedLocation.ValidFrom = value
          OnPropertyChanged("ValidFrom")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property ValidUntil As Date?
      Get
        Return SelectedLocation?.ValidUntil
      End Get
      Set(ByVal value As Date?)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(ValidUntil, value) Then
          SelectedLocation.ValidUntil = value
          OnPropertyChanged("ValidUntil")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property MaxGuests As Integer
      Get
        Return If(SelectedLocation?.MaxGuests, 0)
      End Get
      Set(ByVal value As Integer)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(MaxGuests, value) Then
          SelectedLocation.MaxGuests = value
          OnPropertyChanged("MaxGuests")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property Partner As String
      Get
        Return SelectedLocation?.Partner
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(Partner, value) Then
          SelectedLocation.Partner = value
          OnPropertyChanged("Partner")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property PartnerUID As Guid?
      Get
        Return SelectedLocation?.PartnerUID
      End Get
      Set(ByVal value As Guid?)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(PartnerUID, value) Then
          SelectedLocation.PartnerUID = value
          OnPropertyChanged("PartnerUID")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property ContactName As String
      Get
        Return SelectedLocation?.ContactName
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(ContactName, value) Then
          SelectedLocation.ContactName = value
          OnPropertyChanged("ContactName")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property ContactTelephone As String
      Get
        Return SelectedLocation?.ContactTelephone
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(ContactTelephone, value) Then
          SelectedLocation.ContactTelephone = value
          OnPropertyChanged("ContactTelephone")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property RemarkGuests As String
      Get
        Return SelectedLocation?.RemarkGuests
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(RemarkGuests, value) Then
          SelectedLocation.RemarkGuests = value
          OnPropertyChanged("RemarkGuests")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property RemarkEmployees As String
      Get
        Return SelectedLocation?.RemarkEmployees
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(RemarkEmployees, value) Then
          SelectedLocation.RemarkEmployees = value
          OnPropertyChanged("RemarkEmployees")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property Note As String
      Get
        Return SelectedLocation?.Note
      End Get
      Set(ByVal value As String)
        If SelectedLocation IsNot Nothing AndAlso Not Equals(Note, value) Then
          SelectedLocation.Note = value
          OnPropertyChanged("Note")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property Latitude As Double
      Get
        Return If(_selectedLocation?.Latitude, 0.0)
      End Get
      Set(ByVal value As Double)
        ' A value of 0 is stored as Nothing, and the getter turns Nothing back into 0.0, so a zero
        ' coordinate and a missing one look the same to the view. For example, setting 0 when
        ' Latitude is already Nothing leaves the location untouched, provided IsDifferent reports
        ' the two values as equal.
        Dim v As Double? = If(Not value = 0, New Double?(value), Nothing)
        If _selectedLocation IsNot Nothing AndAlso Me.IsDifferent(v, _selectedLocation.Latitude) Then
          _selectedLocation.Latitude = v
          OnPropertyChanged("Latitude")
          HasChanges = True
        End If
      End Set
    End Property

    Public Property Longitude As Double
      Get
        Return If(_selectedLocation?.Longitude, 0.0)
      End Get
      Set(ByVal value As Double)
        Dim v As Double? = If(Not value = 0, New Double?(value), Nothing)
        If _selectedLocation IsNot Nothing AndAlso Me.IsDifferent(v, _selectedLocation.Longitude) Then
          _selectedLocation.Longitude = v
          OnPropertyChanged("Longitude")
          HasChanges = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' No setter and no stored field; it is rebuilt from the three address parts on each read.
    ''' Street "Main St", PostCode "12345" and Town Nothing give "Main St - 12345 ", and with no
    ''' selection the result is " -  ".
    ''' </summary>
    Public ReadOnly Property AddressLine As String
      Get
        Return $"{Street} - {PostCode} {Town}"
      End Get
    End Property


    Public Property HasChanges As Boolean
      Get
        Return _hasChanges
      End Get
      Set(ByVal value As Boolean)
        ' MarkAsChanged runs for every True write outside fill mode, so edits to each selected
        ' location reach the repository even while the flag is already True.
        If _fillMode Then Return
        If Not Equals(_hasChanges, value) Then
          _hasChanges = value
          OnPropertyChanged("HasChanges")
        End If
        ' A False write never calls MarkAsChanged, and neither does a True write with no
        ' selection.
        If value AndAlso SelectedLocation IsNot Nothing Then
          _repository.MarkAsChanged(SelectedLocation)
        End If
      End Set
    End Property

    Private _searchDescription As String
    Public Property SearchDescription As String
      Get
        Return _searchDescription
      End Get
      Set(value As String)
        ' VB string comparison treats Nothing and "" as equal, so changing between them raises no
        ' notification and leaves CanSearch unchanged.
        If _searchDescription <> value Then
          _searchDescription = value
          OnPropertyChanged("SearchDescription")
          OnSearchParametersChanged()
        End If
      End Set
    End Property

    Private _searchPostCode As String
    Public Property SearchPostCode As String
      Get
        Return _searchPostCode
      End Get
      Set(value As String)
        ' String.Equals, unlike the <> above, tells Nothing and "" apart, so that change does
        ' reach OnSearchParametersChanged.
        If Not String.Equals(_searchPostCode, value) Then
          _searchPostCode = value
          OnPropertyChanged("SearchPostCode")
          OnSearchParametersChanged()
        End If
      End Set
    End Property

    Private _searchTown As String
    Public Property SearchTown As String
      Get
        Return _searchTown
      End Get
      Set(value As String)
        If Not String.Equals(_searchTown, value) Then
          _searchTown = value
          OnPropertyChanged("SearchTown")
          OnSearchParametersChanged()
        End If
      End Set
    End Property

    Private _canSearch As Boolean

    Public ReadOnly Property CanSearch As Boolean
      Get
        Return _canSearch
      End Get
    End Property

    Private Sub OnSearchParametersChanged()
      ' True if any of the three search fields holds a character other than whitespace. For
      ' example, only SearchTown = "  " gives False, and SearchPostCode = "1" gives True.
      _canSearch = Not String.IsNullOrWhiteSpace(_searchDescription) OrElse Not String.IsNullOrWhiteSpace(_searchPostCode) OrElse Not String.IsNullOrWhiteSpace(_searchTown)
      ' Raised on every search field change, even when the computed value is the same.
      OnPropertyChanged("CanSearch")
    End Sub

    ''' <summary>
    ''' The new location goes into both the repository and the displayed list. If no search has
    ''' assigned Locations yet, an empty list is created first.
    ''' </summary>
    Public Sub addLocation()
      ' Color -1 matches the value the Color getter reports when nothing is selected; the
      ' description is a fixed placeholder for the user to overwrite.
      Dim l As Location = New Location With {
          .LocationUID = Guid.NewGuid(),
          .Color = -1,
          .Description = "Neue Location"
      }
      ' Created through the property setter so the view is notified of the new collection before
      ' the item is added to it.
      If _locations Is Nothing Then Locations = New ObservableCollection(Of Location)()
      ' The repository is updated before the list, so the list never shows a location the
      ' repository does not know.
      _repository.Add(l)
      _locations.Add(l)
      ' The new location is not selected by this method, so MarkAsChanged here receives the
      ' current selection, if any; the repository already knows the new one through Add.
      HasChanges = True
    End Sub

    Public Sub deleteLocation()
      ' The selection is captured first because the steps below clear it.
      Dim l As Location = SelectedLocation
      _repository.Delete(l)
      _locations.Remove(l)
      ' Clearing the selection re-notifies every field property with empty or default values and
      ' sets IsLocationSelected to False.
      SelectedLocation = Nothing
      ' With the selection already Nothing, this only raises the flag and skips MarkAsChanged; the
      ' removal is recorded through Delete.
      HasChanges = True
    End Sub

    Public Sub saveLocation()
      ' If SaveChanges throws, the next line is skipped and HasChanges stays True.
      _repository.SaveChanges()
      HasChanges = False
    End Sub

    Public Async Function SearchAsync() As Task
      Try
        ' IsBusy is reset in Finally, so it returns to False whether the search succeeds or fails.
        IsBusy = True
        ' The three text criteria are copied from the backing fields, and all three Ignore flags
        ' are set, so the search does not limit results by validity period, branch or department.
        Dim sf As New LocationSearchFields() With {
            .Description = _searchDescription,
            .PostCode = _searchPostCode,
            .Town = _searchTown,
            .IgnoreValidTimeSpan = True,
            .IgnoreBranchFilter = True,
            .IgnoreDepartmentFilter = True
        }
        ' ToList runs the repository query inside the started task, off the caller's thread. The
        ' collection is built there too, and it is assigned to Locations only after the await
        ' returns.
        Locations = Await Task.Factory.StartNew(Of ObservableCollection(Of Location))(Function() New ObservableCollection(Of Location)(_repository.GetLocations(_filterbranches, _filterDepartments, sf).ToList))
      Catch ex As Exception
        ' The exception reaches the caller of SearchAsync after Finally has reset IsBusy.
        Throw ex
      Finally
        IsBusy = False
      End Try
    End Function

  End Class

End Namespace
