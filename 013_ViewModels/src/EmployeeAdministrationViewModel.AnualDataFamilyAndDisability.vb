' Edits an employee's yearly employment data, family members with their per-member properties,
' degrees of disability and contacts. Each area has a collection property, a selected-item
' property, wrapper properties that read and write fields of the selected entity, and Add/Delete
' methods. The Add/Delete methods go through a repository, update the collection, move the
' selection and set HasChanges. Wrapper setters go through an On...Changed helper that marks the
' entity as changed in its repository before raising the notification. Selecting a family member
' rebuilds that member's property list from _allMemberProperties, and rebuilding the list in turn
' selects the member's first property.
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.EmployeesAdministration.Employee
Imports Models.EmployeesAdministration.Employment
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Partial Public Class EmployeeAdministrationViewModel : Inherits ViewModelBase


#Region "Fields"
#End Region ' Fields


#Region "Public Properties"


#End Region ' Public Properties


#Region "Public Methods"


    ''' <summary>
    ''' Reloads the yearly data and then reselects the entry whose Year matches the one selected
    ''' before. A fresh entry object is picked even if the user stays on the same year. If no
    ''' reloaded entry has that year, FirstOrDefault leaves the selection at Nothing.
    ''' </summary>
    Public Sub RefreshEmploymentAnualData()
        ' The year is captured before the reload because the reload replaces the objects, so the
        ' old selection cannot be found again by reference.
        Dim yearBefore As Integer? = AnualData?.Year
        LoadDataEmploymentAnualData()
        ' The collection must be replaced before the selection is set, because CanDeleteAnualData
        ' reads both and the selection has to be an element of the new list.
        EmploymentAnualDatas = New ObservableCollection(Of AnualData)(_payload.EmploymentAnualData)
        AnualData = (From t In _payload.EmploymentAnualData
                     Where t.Year = yearBefore
                     Select t).FirstOrDefault
    End Sub

    ''' <summary>
    ''' Removes the selected entry from the repository and the list and selects its neighbour. For
    ''' example, if index 2 is selected in a list of 3, the count becomes 2 and Min(2, 1) gives
    ''' index 1, the new last item. If index 0 is selected, it stays 0, so the next item moves into
    ''' place. If the only item is removed, Min(0, -1) is -1 and the selection becomes Nothing.
    ''' </summary>
    Public Sub DeleteAnualData()

        ' The index is read before removal, since afterwards the item is no longer in the list.
        Dim currentIndex As Integer = EmploymentAnualDatas.IndexOf(AnualData)

        _anualDataRepository.Delete(AnualData)
        EmploymentAnualDatas.Remove(AnualData)

        currentIndex = Math.Min(currentIndex, EmploymentAnualDatas.Count - 1)

        AnualData = (If(currentIndex >= 0, EmploymentAnualDatas(currentIndex), Nothing))

        ' Raised explicitly because the item count changed, and the AnualData setter only notifies
        ' when the selected object actually differs.
        OnPropertyChanged(NameOf(CanDeleteAnualData))

        HasChanges = True

    End Sub

#End Region ' Public Methods

#Region "Bindable Properties"

#Region "Properties of EmploymentAnualData"

    ''' <summary>
    ''' Replacing the collection enables adding exactly when a collection exists. Unlike the other
    ''' collection setters here, this setter leaves AnualData alone, so callers such as
    ''' RefreshEmploymentAnualData set the selection themselves.
    ''' </summary>
    Public Property EmploymentAnualDatas As ObservableCollection(Of AnualData)
        Get
            Return _employmentAnualDatas
        End Get
        Set(value As ObservableCollection(Of AnualData))
            If Not Object.Equals(_employmentAnualDatas, value) Then
                _employmentAnualDatas = value
                OnPropertyChanged(NameOf(EmploymentAnualDatas))

                CanAddAnualData = Not value Is Nothing

            End If
        End Set
    End Property

    ''' <summary>
    ''' A change of selection also refreshes CanDeleteAnualData, which depends on whether an entry
    ''' is selected.
    ''' </summary>
    Public Property AnualData As AnualData
        Get
            Return _anualData
        End Get
        Set(value As AnualData)
            If Not Object.Equals(_anualData, value) Then

                _anualData = value
                OnPropertyChanged(NameOf(AnualData))
                OnPropertyChanged(NameOf(CanDeleteAnualData))

            End If
        End Set
    End Property

#End Region ' Properties of EmploymentAnualData

#End Region '  Bindable Properties



#Region "Bindable Property CanAdd/DeleteAnualData"

    Public Property CanAddAnualData As Boolean
        Get
            Return _canAddAnualData
        End Get
        Set(value As Boolean)

            If Not Object.Equals(_canAddAnualData, value) Then
                _canAddAnualData = value
                OnPropertyChanged(NameOf(CanAddAnualData))
            End If

        End Set
    End Property

    ''' <summary>
    ''' Deleting is allowed only when the list is non-empty and an entry is selected. A missing list
    ''' counts as zero items.
    ''' </summary>
    Public ReadOnly Property CanDeleteAnualData As Boolean
        Get
            Return (If(EmploymentAnualDatas?.Count, 0) > 0 AndAlso Not AnualData Is Nothing)
        End Get
    End Property

#End Region ' Bindable Property CanAdd/DeleteAnualData

#Region "Bindable Properties of FamilyMemberProperty"

    ''' <summary>
    ''' Creates a property entry for the selected family member, defaulting to the first available
    ''' property definition. changeSaveState lets a caller add without marking the model dirty.
    ''' setAsNewFamilyMember selects the new entry. FamilyMember must not be Nothing, which the
    ''' CanAddFamilyMemberProperty rule in the FamilyMember setter reflects.
    ''' </summary>
    Public Function AddFamilyMemberProperty(changeSaveState As Boolean, setAsNewFamilyMember As Boolean) As FamilyMemberProperty

        ' Without a property definition there is nothing to copy from, so the method fails with
        ' InvalidOperationException instead of creating an empty entry.
        If _properties Is Nothing OrElse _properties.Count = 0 Then
            Throw New InvalidOperationException(ERROR_NO_PROPERTY_AVAILABLE)
        End If

        Dim firstProperty As Models.EmployeesAdministration.Employee.PersonProperty = _properties.First

        ' The display fields of the definition are copied onto the entry, so it can be shown
        ' without a lookup. The FamilyMemberPropertyPropertyUID setter keeps these copies in step
        ' when the definition is changed later.
        Dim newProperty As New FamilyMemberProperty() With {.FamilyMemberPropertyUID = Guid.NewGuid(),
                                                             .FamilyMemberUID = FamilyMember.FamilyMemberUID,
                                                             .PropertyCategoryName = firstProperty.CategoryName,
                                                             .PropertyCategoryUID = firstProperty.CategoryUID,
                                                             .PropertyColor = firstProperty.Color,
                                                             .PropertyGroupName = firstProperty.GroupName,
                                                             .PropertyGroupUID = firstProperty.GroupUID,
                                                             .PropertyIcon = firstProperty.Icon,
                                                             .PropertyName = firstProperty.Name,
                                                             .PropertyShortName = firstProperty.ShortName,
                                                             .PropertySortId = firstProperty.SortId,
                                                             .PropertyUID = firstProperty.PropertyUID}

        ' The entry is registered with the repository first and then shown in the bound list. The
        ' new entry is added only to FamilyMemberProperties, not to _allMemberProperties.
        _familyMemberPropertyRepository.Add(newProperty)
        FamilyMemberProperties.Add(newProperty)

        If setAsNewFamilyMember Then
            Me.FamilyMemberProperty = newProperty
        End If

        If changeSaveState Then
            HasChanges = True
        End If

        Return newProperty

    End Function

    ''' <summary>
    ''' Uses the same neighbour-selection rule as DeleteAnualData: the index is clamped to the
    ''' shrunken list, and -1 means nothing is left to select. Always returns True.
    ''' </summary>
    Public Function DeleteFamilyMemberProperty() As Boolean

        Dim prevIndex As Integer = FamilyMemberProperties.IndexOf(FamilyMemberProperty)

        _familyMemberPropertyRepository.Delete(FamilyMemberProperty)
        FamilyMemberProperties.Remove(FamilyMemberProperty)

        prevIndex = Math.Min(prevIndex, FamilyMemberProperties.Count - 1)

        FamilyMemberProperty = If(prevIndex >= 0,
                           FamilyMemberProperties(prevIndex),
                           Nothing)

        OnPropertyChanged(NameOf(CanDeleteFamilyMemberProperty))

        HasChanges = True

        Return True

    End Function

    ''' <summary>
    ''' True only when the list has items and one of them is selected.
    ''' </summary>
    Public ReadOnly Property CanDeleteFamilyMemberProperty As Boolean
        Get
            Return (If(FamilyMemberProperties?.Count, 0) > 0 AndAlso Not FamilyMemberProperty Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Set only from the FamilyMember setter. It is true when a member is selected and at least one
    ''' property definition exists.
    ''' </summary>
    Public Property CanAddFamilyMemberProperty As Boolean
        Get
            Return _canAddFamilyMemberProperty
        End Get
        Private Set(value As Boolean)
            If Not _canAddFamilyMemberProperty = value Then
                _canAddFamilyMemberProperty = value
                OnPropertyChanged(NameOf(CanAddFamilyMemberProperty))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Replacing the list selects its first entry, or Nothing for an empty or missing list, so the
    ''' selection never points into a discarded list.
    ''' </summary>
    Public Property FamilyMemberProperties As ObservableCollection(Of FamilyMemberProperty)
        Get
            Return _familyMemberProperties
        End Get
        Set(value As ObservableCollection(Of FamilyMemberProperty))
            If Not Object.Equals(_familyMemberProperties, value) Then
                _familyMemberProperties = value
                OnPropertyChanged(NameOf(FamilyMemberProperties))
                FamilyMemberProperty = If(value Is Nothing, Nothing, value.FirstOrDefault)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every wrapper property reads the selected entry, so all of them are re-announced when the
    ''' selection changes, together with the flags that depend on the selection.
    ''' </summary>
    Public Property FamilyMemberProperty As FamilyMemberProperty
        Get
            Return _familyMemberProperty
        End Get
        Set(value As FamilyMemberProperty)
            If Not Object.Equals(_familyMemberProperty, value) Then

                _familyMemberProperty = value
                OnPropertyChanged(NameOf(FamilyMemberProperty))
                OnPropertyChanged(NameOf(FamilyMemberPropertyNote))
                OnPropertyChanged(NameOf(FamilyMemberPropertyPropertyUID))
                OnPropertyChanged(NameOf(FamilyMemberPropertyValue))
                OnPropertyChanged(NameOf(IsFamilyMemberPropertySelected))
                OnPropertyChanged(NameOf(CanDeleteFamilyMemberProperty))

            End If
        End Set
    End Property


    ''' <summary>
    ''' Each wrapper getter returns Nothing or a default when no entry is selected. Each setter does
    ''' nothing in that case.
    ''' </summary>
    Public Property FamilyMemberPropertyNote As String
        Get
            Return _familyMemberProperty?.Note
        End Get
        Set(value As String)
            If Not _familyMemberProperty Is Nothing AndAlso
                Not String.Equals(_familyMemberProperty.Note, value) Then

                _familyMemberProperty.Note = value
                ' CallerMemberName passes the name of this wrapper property, so the notification
                ' goes out for the bound property and not for the helper.
                OnFamilyMemberPropertyChanged()

            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the definition reference also refreshes the copied display fields from the matching
    ''' entry in _properties.
    ''' </summary>
    Public Property FamilyMemberPropertyPropertyUID As Guid
        Get
            Return If(_familyMemberProperty Is Nothing, Guid.Empty, _familyMemberProperty.PropertyUID)
        End Get
        Set(value As Guid)
            If Not _familyMemberProperty Is Nothing AndAlso
                Not _familyMemberProperty.PropertyUID = value Then

                _familyMemberProperty.PropertyUID = value

                Dim foundProperty As Models.EmployeesAdministration.Employee.PersonProperty =
                    _properties?.FirstOrDefault(Function(p) p.PropertyUID = value)

                ' If the new UID matches no definition, or _properties is Nothing, the copied
                ' fields are cleared. The colour is set to -1 and the UIDs to Guid.Empty.
                ' PropertyUID itself keeps the new value.
                If Not foundProperty Is Nothing Then
                    _familyMemberProperty.PropertyCategoryName = foundProperty.CategoryName
                    _familyMemberProperty.PropertyCategoryUID = foundProperty.CategoryUID
                    _familyMemberProperty.PropertyColor = foundProperty.Color
                    _familyMemberProperty.PropertyGroupName = foundProperty.GroupName
                    _familyMemberProperty.PropertyGroupUID = foundProperty.GroupUID
                    _familyMemberProperty.PropertyIcon = foundProperty.Icon
                    _familyMemberProperty.PropertyName = foundProperty.Name
                    _familyMemberProperty.PropertyShortName = foundProperty.ShortName
                    _familyMemberProperty.PropertySortId = foundProperty.SortId

                Else

                    _familyMemberProperty.PropertyCategoryName = Nothing
                    _familyMemberProperty.PropertyCategoryUID = Guid.Empty
                    _familyMemberProperty.PropertyColor = -1
                    _familyMemberProperty.PropertyGroupName = Nothing
                    _familyMemberProperty.PropertyGroupUID = Guid.Empty
                    _familyMemberProperty.PropertyIcon = Nothing
                    _familyMemberProperty.PropertyName = Nothing
                    _familyMemberProperty.PropertyShortName = Nothing
                    _familyMemberProperty.PropertySortId = Nothing

                End If

                OnFamilyMemberPropertyChanged()

            End If

        End Set
    End Property

    ''' <summary>
    ''' The comparison uses the raw input, but the value stored is the result of GetCuttedString
    ''' with 50.
    ''' </summary>
    Public Property FamilyMemberPropertyValue As String
        Get
            Return _familyMemberProperty?.Value
        End Get
        Set(value As String)
            If Not _familyMemberProperty Is Nothing AndAlso
                Not String.Equals(_familyMemberProperty.Value, value) Then

                _familyMemberProperty.Value = GetCuttedString(value, 50)
                OnFamilyMemberPropertyChanged()

            End If
        End Set
    End Property

    Public ReadOnly Property IsFamilyMemberPropertySelected As Boolean
        Get
            Return Not _familyMemberProperty Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' The entity is marked changed in the repository before the UI is notified and before
    ''' HasChanges is set. Nothing happens when no entry is selected.
    ''' </summary>
    Private Sub OnFamilyMemberPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)

        If Not _familyMemberProperty Is Nothing Then
            _familyMemberPropertyRepository.MarkAsChanged(_familyMemberProperty)
            OnPropertyChanged(propertyName)
            HasChanges = True
        End If

    End Sub

#End Region ' Bindable Properties of FamilyMemberProperty

#Region "Bindable Properties of FamilyMember"


    ''' <summary>
    ''' Opens the editor for family member types and then reloads the choice list. The member's type
    ''' is reselected by the UID it had before the edit. If that type is no longer listed,
    ''' FirstOrDefault yields a default pair and its Key is assigned. Returns the editor's result
    ''' unchanged.
    ''' </summary>
    Public Function EditFamilyMemberTypes() As Boolean

        ' The UID is saved before the list is replaced, because rebinding the list can change the
        ' bound selection.
        Dim savedFamilyMemberTypeUID As Guid = FamilyMemberTypeUID

        Dim result As Boolean = _editTypesCommand.EditTypes(TypTypen.Familienangehörige)

        ' A new BindingList is built instead of updating the old one, so the binding sees a
        ' replaced list.
        FamilyMemberTypes = New BindingList(Of KeyValuePair(Of Guid, String))(GetFamilyMemberTypes)

        Dim newFamilyMemberType As KeyValuePair(Of Guid, String) =
                 (From t In FamilyMemberTypes
                  Where t.Key = savedFamilyMemberTypeUID
                  Select t).FirstOrDefault

        ' Assigning through the wrapper setter also refreshes TypeIcon and TypeName and marks the
        ' member changed when the value differs.
        FamilyMemberTypeUID = newFamilyMemberType.Key

        Return result

    End Function

    ''' <summary>
    ''' Follows the same steps as EditFamilyMemberTypes, but for the state list. The previous state
    ''' UID is reselected after the editor closes.
    ''' </summary>
    Public Function EditFamilyMemberStates() As Boolean

        Dim savedFamilyMemberStateUID As Guid = FamilyMemberStateUID

        Dim result As Boolean = _editStatesCommand.EditStates(StatuswerteTypen.KategorieFamilienangehörige)

        FamilyMemberStates = New BindingList(Of KeyValuePair(Of Guid, String))(GetFamilyMemberStates)

        Dim newFamilyMemberState As KeyValuePair(Of Guid, String) =
             (From t In FamilyMemberStates
              Where t.Key = savedFamilyMemberStateUID
              Select t).FirstOrDefault

        FamilyMemberStateUID = newFamilyMemberState.Key

        Return result

    End Function

    ''' <summary>
    ''' Creates a member linked to the current employee and registers it with the repository.
    ''' changeSaveState and setAsNewFamilyMember have the same meaning as in
    ''' AddFamilyMemberProperty.
    ''' </summary>
    Public Function AddFamilyMember(changeSaveState As Boolean, setAsNewFamilyMember As Boolean) As FamilyMember

        Dim _familyMember As New FamilyMember() With {.FamilyMemberUID = Guid.NewGuid,
                                                      .EmployeeUID = EmployeeUID}

        _familyMemberRepository.Add(_familyMember)

        ' When no list exists yet, the backing field is filled directly. This bypasses the
        ' FamilyMembers setter, so no notification is raised for the list and CanAddFamilyMember
        ' keeps its value.
        If _familyMembers Is Nothing Then
            _familyMembers = New ObservableCollection(Of FamilyMember)
        End If

        FamilyMembers.Add(_familyMember)

        If setAsNewFamilyMember Then
            Me.FamilyMember = _familyMember
        End If

        If changeSaveState Then
            HasChanges = True
        End If

        Return _familyMember

    End Function

    ''' <summary>
    ''' Uses the same index-clamping selection rule as DeleteAnualData and always returns True.
    ''' Moving the selection also rebuilds the property list for the newly selected member.
    ''' </summary>
    Public Function DeleteFamilyMember() As Boolean

        Dim prevIndex As Integer = FamilyMembers.IndexOf(FamilyMember)

        _familyMemberRepository.Delete(FamilyMember)
        FamilyMembers.Remove(FamilyMember)

        prevIndex = Math.Min(prevIndex, FamilyMembers.Count - 1)

        FamilyMember = If(prevIndex >= 0,
                           FamilyMembers(prevIndex),
                           Nothing)

        OnPropertyChanged(NameOf(CanDeleteFamilyMember))

        HasChanges = True

        Return True

    End Function

    Public ReadOnly Property CanDeleteFamilyMember As Boolean
        Get
            Return (If(FamilyMembers?.Count, 0) > 0 AndAlso Not FamilyMember Is Nothing)
        End Get
    End Property

    Public Property CanAddFamilyMember As Boolean
        Get
            Return _canAddFamilyMember
        End Get
        Set(value As Boolean)
            If Not Object.Equals(_canAddFamilyMember, value) Then
                _canAddFamilyMember = value
                OnPropertyChanged(NameOf(CanAddFamilyMember))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Order matters here. CanAddFamilyMember follows whether a list exists, then the first member
    ''' is selected, which rebuilds its property list. CanDeleteFamilyMember is announced last
    ''' because the FamilyMember setter does not notify when the first member equals the old
    ''' selection, for example Nothing both times.
    ''' </summary>
    Public Property FamilyMembers As ObservableCollection(Of FamilyMember)
        Get
            Return _familyMembers
        End Get
        Set(value As ObservableCollection(Of FamilyMember))
            If Not Object.Equals(_familyMembers, value) Then
                _familyMembers = value
                OnPropertyChanged(NameOf(FamilyMembers))
                CanAddFamilyMember = Not value Is Nothing
                FamilyMember = If(value Is Nothing, Nothing, value.FirstOrDefault)
                OnPropertyChanged(NameOf(CanDeleteFamilyMember))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Besides re-announcing every wrapper property, a new selection rebuilds
    ''' FamilyMemberProperties for that member. That rebuild selects the member's first property.
    ''' </summary>
    Public Property FamilyMember As FamilyMember
        Get
            Return _familyMember
        End Get
        Set(value As FamilyMember)
            If Not Object.Equals(_familyMember, value) Then

                _familyMember = value
                OnPropertyChanged(NameOf(FamilyMember))
                OnPropertyChanged(NameOf(FamilyMemberFirstName))
                OnPropertyChanged(NameOf(FamilyMemberLastName))
                OnPropertyChanged(NameOf(FamilyMemberNickname))
                OnPropertyChanged(NameOf(FamilyMemberProfession))
                OnPropertyChanged(NameOf(FamilyMemberBirthday))
                OnPropertyChanged(NameOf(FamilyMemberNotificationLevel))
                OnPropertyChanged(NameOf(FamilyMemberTypeUID))
                OnPropertyChanged(NameOf(FamilyMemberStateUID))
                OnPropertyChanged(NameOf(FamilyMemberPhone1))
                OnPropertyChanged(NameOf(FamilyMemberPhone2))
                OnPropertyChanged(NameOf(FamilyMemberEmail))
                OnPropertyChanged(NameOf(FamilyMemberNote))
                OnPropertyChanged(NameOf(IsFamilyMemberSelected))
                OnPropertyChanged(NameOf(CanDeleteFamilyMember))

                SetFamilyMemberProperties()

                ' Matches the precondition of AddFamilyMemberProperty: a selected member and at
                ' least one property definition.
                CanAddFamilyMemberProperty = Not value Is Nothing AndAlso
                    Not _properties Is Nothing AndAlso _properties.Count > 0

            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting the birthday recomputes the stored Age, or clears it when the birthday is removed.
    ''' </summary>
    Public Property FamilyMemberBirthday As Date?
        Get
            Return _familyMember?.Birthday
        End Get
        Set(value As Date?)
            If Not _familyMember Is Nothing AndAlso IsDifferent(_familyMember.Birthday, value) Then
                _familyMember.Birthday = value
                _familyMember.Age = Nothing
                If value.HasValue Then
                    ' Age is the year difference, minus one if this year's birthday has not been
                    ' reached yet. For someone born in June, evaluated in March 24 years later, 24
                    ' is first computed. Adding 24 years to the birthday lands in June, which is
                    ' after today, so Age becomes 23.
                    _familyMember.Age = DateTime.Now.Year - value.Value.Year
                    If DateTime.Now.Date < value.Value.AddYears(_familyMember.Age.Value) Then
                        _familyMember.Age -= 1
                    End If
                End If
                OnFamilyMemberChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The stored value is the result of GetCuttedString with 50. First name, last name and the two
    ''' phone numbers use 50 as well, while nickname and profession use 100.
    ''' </summary>
    Public Property FamilyMemberEmail As String
        Get
            Return _familyMember?.Email
        End Get
        Set(value As String)
            If Not _familyMember Is Nothing AndAlso
                Not String.Equals(_familyMember.Email, value) Then

                _familyMember.Email = GetCuttedString(value, 50)
                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    Public Property FamilyMemberFirstName As String
        Get
            Return _familyMember?.FirstName
        End Get
        Set(value As String)
            If Not _familyMember Is Nothing AndAlso
                Not String.Equals(_familyMember.FirstName, value) Then

                _familyMember.FirstName = GetCuttedString(value, 50)
                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    Public Property FamilyMemberLastName As String
        Get
            Return _familyMember?.LastName
        End Get
        Set(value As String)
            If Not _familyMember Is Nothing AndAlso
                Not String.Equals(_familyMember.LastName, value) Then

                _familyMember.LastName = GetCuttedString(value, 50)
                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    Public Property FamilyMemberNickname As String
        Get
            Return _familyMember?.Nickname
        End Get
        Set(value As String)
            If Not _familyMember Is Nothing AndAlso
                Not String.Equals(_familyMember.Nickname, value) Then

                _familyMember.Nickname = GetCuttedString(value, 100)
                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    ''' <summary>
    ''' The note is stored as given, with no GetCuttedString call.
    ''' </summary>
    Public Property FamilyMemberNote As String
        Get
            Return _familyMember?.Note
        End Get
        Set(value As String)
            If Not _familyMember Is Nothing AndAlso
                Not String.Equals(_familyMember.Note, value) Then

                _familyMember.Note = value
                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    ''' <summary>
    ''' With no member selected, the getter reports Keine.
    ''' </summary>
    Public Property FamilyMemberNotificationLevel As FamilienBenachrichtigungslevel
        Get
            Return If(_familyMember?.NotificationLevel, FamilienBenachrichtigungslevel.Keine)
        End Get
        Set(value As FamilienBenachrichtigungslevel)
            If Not _familyMember Is Nothing AndAlso _familyMember.NotificationLevel <> value Then
                _familyMember.NotificationLevel = value
                OnFamilyMemberChanged()
            End If
        End Set
    End Property

    Public Property FamilyMemberProfession As String
        Get
            Return _familyMember?.Profession
        End Get
        Set(value As String)
            If Not _familyMember Is Nothing AndAlso
                Not String.Equals(_familyMember.Profession, value) Then

                _familyMember.Profession = GetCuttedString(value, 100)
                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    ''' <summary>
    ''' The incoming Guid goes through GetNullableGuid before comparing and storing. The state
    ''' lookup uses the raw value.
    ''' </summary>
    Public Property FamilyMemberStateUID As Guid
        Get
            Return If(_familyMember?.StateUID, Guid.Empty)
        End Get
        Set(value As Guid)

            Dim newUID As Guid? = GetNullableGuid(value)

            If Not _familyMember Is Nothing AndAlso
                IsDifferent(_familyMember.StateUID, newUID) Then

                _familyMember.StateUID = newUID
                ' The state's icon and name are copied onto the member, or set to Nothing when
                ' _statesRepository finds no state.
                Dim foundState As Models.Common.State = _statesRepository.GetState(value)
                _familyMember.StateIcon = foundState?.Icon
                _familyMember.StateName = foundState?.Name

                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    Public Property FamilyMemberPhone1 As String
        Get
            Return _familyMember?.Telefone1
        End Get
        Set(value As String)
            If Not _familyMember Is Nothing AndAlso
                Not String.Equals(_familyMember.Telefone1, value) Then

                _familyMember.Telefone1 = GetCuttedString(value, 50)
                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    Public Property FamilyMemberPhone2 As String
        Get
            Return _familyMember?.Telefone2
        End Get
        Set(value As String)
            If Not _familyMember Is Nothing AndAlso
                Not String.Equals(_familyMember.Telefone2, value) Then

                _familyMember.Telefone2 = GetCuttedString(value, 50)
                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    Public Property FamilyMemberTypeUID As Guid
        Get
            Return If(_familyMember?.TypeUID, Guid.Empty)
        End Get
        Set(value As Guid)

            Dim newTypeUID As Guid? = GetNullableGuid(value)

            If Not _familyMember Is Nothing AndAlso
                IsDifferent(_familyMember.TypeUID, newTypeUID) Then

                _familyMember.TypeUID = newTypeUID
                ' The type list is fetched from the repository on every change and filtered by the
                ' raw value. The first match supplies the copied icon and name.
                Dim foundType As Models.Common.Type = _typesRepository.GetTypes(TypTypen.Familienangehörige, False, Nothing).Where(Function(t) t.TypeUID = value).FirstOrDefault
                _familyMember.TypeIcon = foundType?.Icon
                _familyMember.TypeName = foundType?.Name

                OnFamilyMemberChanged()

            End If
        End Set
    End Property

    Public ReadOnly Property IsFamilyMemberSelected As Boolean
        Get
            Return Not _familyMember Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' A new collection is always built, even for the same member, so the FamilyMemberProperties
    ''' setter always runs and reselects the first entry. With no member or no loaded properties the
    ''' list is empty, not Nothing.
    ''' </summary>
    Private Sub SetFamilyMemberProperties()
        If _familyMember Is Nothing OrElse _allMemberProperties Is Nothing Then
            FamilyMemberProperties = New ObservableCollection(Of FamilyMemberProperty)
            Return
        End If

        ' Entries are matched to the member by FamilyMemberUID.
        FamilyMemberProperties = New ObservableCollection(Of FamilyMemberProperty)(_allMemberProperties.Where(Function(x) x.FamilyMemberUID = _familyMember.FamilyMemberUID))
    End Sub

    ''' <summary>
    ''' Uses the same order as OnFamilyMemberPropertyChanged: mark the entity in the repository,
    ''' notify the calling property, then set HasChanges. Nothing happens when no member is
    ''' selected.
    ''' </summary>
    Private Sub OnFamilyMemberChanged(<CallerMemberName> Optional propertyName As String = Nothing)

        If Not _familyMember Is Nothing Then
            _familyMemberRepository.MarkAsChanged(_familyMember)
            OnPropertyChanged(propertyName)
            HasChanges = True
        End If

    End Sub

#End Region ' Bindable Properties of FamilyMember

#Region "Bindable Properties of DegreeOfDisability (Grad der Behinderung)"

    ''' <summary>
    ''' New entries start dated today with a Value of 20 and are selected at once. Unlike the family
    ''' member methods, this always sets HasChanges and has no flags.
    ''' </summary>
    Public Sub AddDegreeOfDisability()

        Dim _degreeOfDisability As New DegreeOfDisability() With {.DegreeOfDisabilityUID = Guid.NewGuid,
                                                                  .EmployeeUID = EmployeeUID,
                                                                  .ValidFrom = DateTime.Now.Date,
                                                                  .Value = 20}

        _degreeOfDisabilityRepository.Add(_degreeOfDisability)

        EmployeeDegreesOfDisability.Add(_degreeOfDisability)
        EmployeeDegreeOfDisability = _degreeOfDisability

        HasChanges = True

    End Sub

    ''' <summary>
    ''' Uses the same neighbour-selection rule as the other Delete methods. The index is clamped to
    ''' the shrunken list, and -1 gives Nothing.
    ''' </summary>
    Public Sub DeleteDegreeOfDisability()

        Dim prevIndex As Integer = EmployeeDegreesOfDisability.IndexOf(EmployeeDegreeOfDisability)

        _degreeOfDisabilityRepository.Delete(EmployeeDegreeOfDisability)
        EmployeeDegreesOfDisability.Remove(EmployeeDegreeOfDisability)

        prevIndex = Math.Min(prevIndex, EmployeeDegreesOfDisability.Count - 1)

        EmployeeDegreeOfDisability = If(prevIndex >= 0,
                       EmployeeDegreesOfDisability(prevIndex),
                       Nothing)

        OnPropertyChanged(NameOf(CanDeleteDegreeOfDisability))

        HasChanges = True

    End Sub

    ''' <summary>
    ''' Replacing the list enables adding when a list exists and selects its first entry. The delete
    ''' flag is announced separately, as in FamilyMembers.
    ''' </summary>
    Public Property EmployeeDegreesOfDisability As ObservableCollection(Of DegreeOfDisability)
        Get
            Return _employeeDegreesOfDisability
        End Get
        Set(value As ObservableCollection(Of DegreeOfDisability))
            If Not Object.Equals(_employeeDegreesOfDisability, value) Then
                _employeeDegreesOfDisability = value
                OnPropertyChanged(NameOf(EmployeeDegreesOfDisability))
                CanAddDegreeOfDisability = Not value Is Nothing
                EmployeeDegreeOfDisability = If(value Is Nothing, Nothing, value.FirstOrDefault)
                OnPropertyChanged(NameOf(CanDeleteDegreeOfDisability))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Re-announces the three wrapper properties and the delete flag for the new selection.
    ''' </summary>
    Public Property EmployeeDegreeOfDisability As DegreeOfDisability
        Get
            Return _employeeDegreeOfDisability
        End Get
        Set(value As DegreeOfDisability)
            If Not Object.Equals(_employeeDegreeOfDisability, value) Then
                _employeeDegreeOfDisability = value
                OnPropertyChanged(NameOf(EmployeeDegreeOfDisability))
                OnPropertyChanged(NameOf(DegreeOfDisabilityValidFrom))
                OnPropertyChanged(NameOf(DegreeOfDisabilityValue))
                OnPropertyChanged(NameOf(DegreeOfDisabilityExhibitoryAdministration))
                OnPropertyChanged(NameOf(CanDeleteDegreeOfDisability))
            End If
        End Set
    End Property

    Private Sub OnDegreeOfDisabilityChanged(<CallerMemberName> Optional propertyName As String = Nothing)

        If Not _employeeDegreeOfDisability Is Nothing Then
            _degreeOfDisabilityRepository.MarkAsChanged(_employeeDegreeOfDisability)
            OnPropertyChanged(propertyName)
            HasChanges = True
        End If
    End Sub

    ''' <summary>
    ''' With nothing selected, the getter reports today's date. The setter ignores input in that
    ''' case.
    ''' </summary>
    Public Property DegreeOfDisabilityValidFrom As Date
        Get
            Return If(_employeeDegreeOfDisability?.ValidFrom, DateTime.Now.Date)
        End Get
        Set(value As Date)
            If Not _employeeDegreeOfDisability Is Nothing AndAlso
                Not Object.Equals(DegreeOfDisabilityValidFrom, value) Then

                _employeeDegreeOfDisability.ValidFrom = value
                OnDegreeOfDisabilityChanged()

            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports 0 when no entry is selected. The setter stores any integer without a range check.
    ''' </summary>
    Public Property DegreeOfDisabilityValue As Integer
        Get
            Return If(_employeeDegreeOfDisability?.Value, 0)
        End Get
        Set(value As Integer)
            If Not _employeeDegreeOfDisability Is Nothing AndAlso
                Not Object.Equals(DegreeOfDisabilityValue, value) Then

                _employeeDegreeOfDisability.Value = value
                OnDegreeOfDisabilityChanged()

            End If
        End Set
    End Property

    Public Property DegreeOfDisabilityExhibitoryAdministration As String
        Get
            Return _employeeDegreeOfDisability?.ExhibitoryAdministration
        End Get
        Set(value As String)
            If Not _employeeDegreeOfDisability Is Nothing AndAlso
                Not Object.Equals(DegreeOfDisabilityExhibitoryAdministration, value) Then

                ' The comparison uses the untrimmed input, but the stored value is trimmed first
                ' and then passed to GetCuttedString with 255. A Nothing input stays Nothing
                ' because of the null-conditional Trim.
                _employeeDegreeOfDisability.ExhibitoryAdministration = GetCuttedString(value?.Trim, 255)
                OnDegreeOfDisabilityChanged()

            End If
        End Set
    End Property

    Public Property CanAddDegreeOfDisability As Boolean
        Get
            Return _canAddDegreeOfDisability
        End Get
        Set(value As Boolean)
            If Not Object.Equals(_canAddDegreeOfDisability, value) Then
                _canAddDegreeOfDisability = value
                OnPropertyChanged(NameOf(CanAddDegreeOfDisability))
            End If
        End Set
    End Property

    ''' <summary>
    ''' True only when the list has entries and one of them is selected.
    ''' </summary>
    Public ReadOnly Property CanDeleteDegreeOfDisability As Boolean
        Get
            Return (If(EmployeeDegreesOfDisability?.Count, 0) > 0 AndAlso Not EmployeeDegreeOfDisability Is Nothing)
        End Get
    End Property

#End Region ' Bindable Properties of DegreeOfDisability (Grad der Behinderung)

#Region "Bindable Properties of Contact"

    ''' <summary>
    ''' The repository decides how the default is switched for this employee and contact. The
    ''' contacts are then reloaded so the list shows the repository's state. HasChanges is set
    ''' afterwards.
    ''' </summary>
    Public Sub SetAsNewDefaultContact()

        _contactRepository.SetAsNewDefaultContact(EmployeeUID, EmployeeContact)
        RefreshEmployeeContacts()

        HasChanges = True

    End Sub

    ''' <summary>
    ''' Follows the same steps as RefreshEmploymentAnualData, but matches on ContactUID. The
    ''' previous contact is reselected from the reloaded data, or the selection becomes Nothing if
    ''' no contact matches.
    ''' </summary>
    Public Sub RefreshEmployeeContacts()

        Dim contactUID As Guid? = EmployeeContact?.ContactUID
        LoadDataEmployeeContacts()
        EmployeeContacts = New ObservableCollection(Of Contact)(_payload.EmployeeContacts)
        EmployeeContact = (From c In _payload.EmployeeContacts
                           Where c.ContactUID = contactUID
                           Select c).FirstOrDefault

    End Sub

#End Region ' Bindable Properties of Contact

End Class
