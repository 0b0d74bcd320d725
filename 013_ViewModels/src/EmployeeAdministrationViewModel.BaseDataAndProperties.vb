Option Explicit On
Option Infer Off
Option Strict On

Imports DevExpress.Charts.Native
Imports DevExpress.Utils
Imports EntityFramework.BaseDataEntityFramework.BaseDataDbContextModule
Imports EntityFramework.EmployeesEntityFramework.EmployeesDbContextModule
Imports EntityFramework.Exceptions
Imports EntityFramework.FilesEntityFramework.DocumentsDbContextModule
Imports EntityFramework.ImportExportEntityFramework
Imports EntityFramework.MandantsEntityFramework.MandantsDbContextModule
Imports EntityFramework.WorkingTimesEntityFramework.WorkingTimesDbContextModule
Imports ExtensionMethods
Imports GLEnums
Imports GLExports
Imports HumanResources
Imports HumanResourcesEnums
Imports Microsoft.Win32
Imports Models.Documents
Imports NodaTime
Imports Message.Mvvm
Imports System.Drawing
Imports System.Runtime.CompilerServices

Partial Public Class EmployeeAdministrationViewModel : Inherits ViewModelBase

#Region "Employee.Address"

    ''' <summary>
    ''' Each address wrapper reads through to the selected address and returns a default when none
    ''' is selected. A write is ignored when no address is selected or the value is unchanged.
    ''' </summary>
    Public Property AddressValidFrom As System.Nullable(Of DateTime)
        Get
            ' With no selected address the null-conditional yields Nothing, which a bound date
            ' editor receives as an empty value rather than a real date.
            Return _employeeAddress?.ValidFrom
        End Get
        Set
            ' The comparison goes through the getter, so it reads the stored date. Equals on two
            ' Nullable dates treats Nothing and Nothing as equal, and Nothing against a set date
            ' as a change.
            If _employeeAddress IsNot Nothing AndAlso
               Not Equals(AddressValidFrom, Value) Then
                _employeeAddress.ValidFrom = Value

                ' The new date is stored before SetCountryAndDuration runs, so it works from the
                ' updated address.
                OnAddressChanged("AddressValidFrom")
                SetCountryAndDuration(_employeeAddress)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This follows AddressValidFrom. The end date is stored first, then the change is announced
    ''' and SetCountryAndDuration runs on an address that already holds both current dates. Editing
    ''' either boundary therefore goes through the same recalculation.
    ''' </summary>
    Public Property AddressValidUntil As System.Nullable(Of DateTime)
        Get
            Return _employeeAddress?.ValidUntil
        End Get
        Set
            If _employeeAddress IsNot Nothing AndAlso
               Not Equals(AddressValidUntil, Value) Then
                _employeeAddress.ValidUntil = Value

                OnAddressChanged("AddressValidUntil")
                SetCountryAndDuration(_employeeAddress)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the two date properties, a visibility change does not call SetCountryAndDuration.
    ''' With no selected address the getter reports Jeder and writes are dropped.
    ''' </summary>
    Public Property AddressVisibilityLevel As Sichtbarkeitslevel
        Get
            Return If(_employeeAddress?.VisibilityLevel, Sichtbarkeitslevel.Jeder)
        End Get
        Set
            If _employeeAddress IsNot Nothing AndAlso
               Not Equals(AddressVisibilityLevel, Value) Then
                _employeeAddress.VisibilityLevel = Value

                OnAddressChanged("AddressVisibilityLevel")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This flag is assigned from outside this region. It notifies only on an actual change, so
    ''' assigning the same value again raises nothing.
    ''' </summary>
    Public Property CanAddAddress As Boolean
        Get
            Return _canAddAddress
        End Get
        Set
            If Not Equals(_canAddAddress, Value) Then
                _canAddAddress = Value

                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is computed on every read and has no change event of its own. Whoever changes
    ''' EmployeeAddresses or EmployeeAddress must raise this name for bindings to refresh.
    ''' </summary>
    Public ReadOnly Property CanDeleteAddress As Boolean
        Get
            ' A Nothing list counts as zero entries through If(..., 0). Both a non-empty list and
            ' a selected address are required, so an empty list with a leftover selection still
            ' reports False.
            Return If(EmployeeAddresses?.Count, 0) > 0 AndAlso EmployeeAddress IsNot Nothing
        End Get
    End Property

#End Region

#Region "Employee.BaseData"

    ''' <summary>
    ''' The caller's property name comes from CallerMemberName. The current address is marked as
    ''' changed along with the employee, even when only an employee field was edited. When both
    ''' exist, PropertyChanged is raised twice with the same name.
    ''' </summary>
    Private Sub OnEmployeeBaseDataChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        ' The setters in this region check Employee before calling here. From them this branch
        ' always runs, and the employee is marked in its repository before the binding is told.
        If Employee IsNot Nothing Then
            _employeeRepository.MarkAsChanged(Employee)
            OnPropertyChanged(propertyName)
            HasChanges = True
        End If

        ' This branch does not depend on the employee branch. Whenever an address is selected, it
        ' is marked in the address repository on every employee edit, even if none of its own
        ' fields were edited.
        If _employeeAddress IsNot Nothing Then
            _addressRepository.MarkAsChanged(_employeeAddress)
            OnPropertyChanged(propertyName)
            HasChanges = True
        End If
    End Sub

    ''' <summary>
    ''' The employee wrappers follow the same pattern: they read a default when no employee is
    ''' loaded, and ignore writes when no employee is loaded or the value is unchanged.
    ''' </summary>
    Public Property EmployeeSalutation As AnredeEnum
        Get
            ' Keine is returned when no employee is loaded, so a form without an employee shows
            ' the empty salutation instead of failing on a null reference.
            Return If(Employee?.Salutation, AnredeEnum.Keine)
        End Get
        Set
            ' Both sides are boxed for Equals, which compares enum values by their number.
            ' Assigning the salutation already shown does nothing and leaves HasChanges untouched.
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeSalutation, Value) Then
                Employee.Salutation = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeFirstName As String
        Get
            Return Employee?.FirstName
        End Get
        Set
            ' String comparison through Equals is ordinal and case-sensitive. Nothing and an empty
            ' string count as different, so changing a field that read Nothing to "" marks the
            ' employee as changed. The same holds for every string wrapper here.
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeFirstName, Value) Then
                Employee.FirstName = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeFamilyName As String
        Get
            Return Employee?.FamilyName
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeFamilyName, Value) Then
                Employee.FamilyName = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeNickname As String
        Get
            Return Employee?.Nickname
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeNickname, Value) Then
                Employee.Nickname = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeSearchCodePrefix As String
        Get
            Return Employee?.SearchCodePrefix
        End Get
        Set
            ' Only this name is raised; the integer SearchCode stored beside it is not re-notified
            ' when the prefix changes, and the reverse holds too.
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeSearchCodePrefix, Value) Then
                Employee.SearchCodePrefix = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeSearchCode As Integer
        Get
            ' A missing employee reads as 0. Because the setter's guard fails without an employee,
            ' a binding that writes 0 back then does nothing.
            Return If(Employee?.SearchCode, 0)
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeSearchCode, Value) Then
                Employee.SearchCode = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeAcronym As String
        Get
            Return Employee?.Acronym
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeAcronym, Value) Then
                Employee.Acronym = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' Date in Visual Basic is DateTime, so any time part a caller supplies is stored as is. The
    ''' setter does not cut it to the date as AddProperty does for ValidFrom.
    ''' </summary>
    Public Property EmployeeDateOfBirth As System.Nullable(Of Date)
        Get
            Return Employee?.DateOfBirth
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeDateOfBirth, Value) Then
                Employee.DateOfBirth = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeGender As Geschlecht
        Get
            ' Unlike the other enum wrappers, the fallback here is 1, not 0.
            Return If(Employee?.Gender, Geschlecht.Männlich)
        End Get
        Set
            ' The comparison uses the getter, which falls back to Männlich only without an
            ' employee. With an employee loaded it compares against the stored gender.
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeGender, Value) Then
                Employee.Gender = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeTaxId As String
        Get
            Return Employee?.TaxId
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeTaxId, Value) Then
                Employee.TaxId = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeSocialSecurityNumber As String
        Get
            Return Employee?.SocialSecurityNumber
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeSocialSecurityNumber, Value) Then
                Employee.SocialSecurityNumber = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeIdentificationCardNumber As String
        Get
            Return Employee?.IdentificationCardNumber
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeIdentificationCardNumber, Value) Then
                Employee.IdentificationCardNumber = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeEuropeanSocialSecurityNumber As String
        Get
            Return Employee?.EuropeanSocialSecurityNumber
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeEuropeanSocialSecurityNumber, Value) Then
                Employee.EuropeanSocialSecurityNumber = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeBirthName As String
        Get
            Return Employee?.BirthName
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeBirthName, Value) Then
                Employee.BirthName = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeBirthNamePrefix As String
        Get
            Return Employee?.BirthNamePrefix
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeBirthNamePrefix, Value) Then
                Employee.BirthNamePrefix = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeBirthNameAffix As String
        Get
            Return Employee?.BirthNameAffix
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeBirthNameAffix, Value) Then
                Employee.BirthNameAffix = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeBirthplace As String
        Get
            Return Employee?.Birthplace
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeBirthplace, Value) Then
                Employee.Birthplace = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeNativeCountryIndicator As Ländercodes
        Get
            ' The country is stored as the text of the enum's integer value, which the setter
            ' writes with CStr(CInt(Value)). A missing employee, a Nothing indicator or unparsable
            ' text all read as -1.
            Dim _Ländercodes As Ländercodes = Ländercodes.Empty

            ' Enum.TryParse given Nothing returns False. It accepts a member name or integer text,
            ' and integer text parses whether or not it matches a defined member.
            If Not System.Enum.TryParse(Employee?.NativeCountryIndicator, _Ländercodes) Then
                ' On failure TryParse leaves the enum's zero value in the variable, not Empty.
                ' This reset is what makes a failed read return Empty.
                _Ländercodes = Ländercodes.Empty
            End If

            Return _Ländercodes
        End Get
        Set
            ' The getter parses on each comparison. Assigning Empty while the stored text is
            ' Nothing compares equal and writes nothing, so the field stays Nothing instead of
            ' becoming "-1".
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeNativeCountryIndicator, Value) Then
                ' Stores the numeric form rather than the member name. The getter's Enum.TryParse
                ' accepts both forms.
                Employee.NativeCountryIndicator = CStr(CInt(Value))

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeTitle As String
        Get
            Return Employee?.Title
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeTitle, Value) Then
                Employee.Title = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeNamePrefix As String
        Get
            Return Employee?.NamePrefix
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeNamePrefix, Value) Then
                Employee.NamePrefix = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    Public Property EmployeeNameAffix As String
        Get
            Return Employee?.NameAffix
        End Get
        Set
            If Employee IsNot Nothing AndAlso
               Not Equals(EmployeeNameAffix, Value) Then
                Employee.NameAffix = Value

                OnEmployeeBaseDataChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default-address read-only properties have no change events of their own. Every one of
    ''' them is raised here whenever the address instance is replaced.
    ''' </summary>
    Public Property EmployeeDefaultAddress As Models.EmployeesAdministration.Employee.Address
        Get
            ' The read-only EmployeeDefaultAddress properties below all read this field directly
            ' rather than through this property.
            Return _employeeDefaultAddress
        End Get
        Set
            ' Equals calls the address's own Equals, which is reference equality unless the model
            ' overrides it. Editing fields of the same instance and assigning it again raises none
            ' of the names below, so such edits do not reach the bindings through this setter.
            If Not Equals(_employeeDefaultAddress, Value) Then
                _employeeDefaultAddress = Value

                OnPropertyChanged()
                OnPropertyChanged("EmployeeDefaultAddressStreet")
                OnPropertyChanged("EmployeeDefaultAddressSupplement")
                OnPropertyChanged("EmployeeDefaultAddressZIPTown")
                OnPropertyChanged("EmployeeDefaultAddressCountry")
                OnPropertyChanged("EmployeeDefaultAddressValidFrom")
                OnPropertyChanged("EmployeeDefaultAddressValidUntil")
                OnPropertyChanged("EmployeeDefaultAddressVisibilityLevel")
                OnPropertyChanged("EmployeeDefaultAddressNullText")
                OnPropertyChanged("EmployeeDefaultAddressIsEmpty")
            End If
        End Set
    End Property

    Public Property EmployeeDefaultContacts As ComponentModel.BindingList(Of Models.EmployeesAdministration.Employee.Contact)
        Get
            Return _employeeDefaultContacts
        End Get
        Set
            ' The comparison is by reference. Changes inside the same list instance do not pass
            ' through here; the BindingList reports those itself.
            If Not Equals(_employeeDefaultContacts, Value) Then
                _employeeDefaultContacts = Value

                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This holds a single contact next to the list. It raises only its own name, and nothing in
    ''' this region keeps it in step with EmployeeDefaultContacts.
    ''' </summary>
    Public Property EmployeeDefaultContact As Models.EmployeesAdministration.Employee.Contact
        Get
            Return _employeeDefaultContact
        End Get
        Set
            If Not Equals(_employeeDefaultContact, Value) Then
                _employeeDefaultContact = Value

                OnPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property EmployeeDefaultAddressStreet As String
        Get
            ' Street and Supplement return Nothing when there is no default address, unlike the
            ' combined ZIP and town text, which returns an empty string.
            Return _employeeDefaultAddress?.Street
        End Get
    End Property

    Public ReadOnly Property EmployeeDefaultAddressSupplement As String
        Get
            Return _employeeDefaultAddress?.Supplement
        End Get
    End Property

    Public ReadOnly Property EmployeeDefaultAddressZIPTown As String
        Get
            ' Each missing part becomes empty, and Trim drops the separating space. ZIP "12345"
            ' with no town gives "12345", and no address gives "".
            Return $"{If(_employeeDefaultAddress?.ZIP, String.Empty)} {If(_employeeDefaultAddress?.Town, String.Empty)}".Trim
        End Get
    End Property

    Public ReadOnly Property EmployeeDefaultAddressCountry As String
        Get
            ' With no default address, -1 is passed to the name service.
            Return _enumNameService.GetName(If(_employeeDefaultAddress?.CountryCode, Ländercodes.Empty))
        End Get
    End Property

    Public ReadOnly Property EmployeeDefaultAddressValidFrom() As System.Nullable(Of Date)
        Get
            Return _employeeDefaultAddress?.ValidFrom
        End Get
    End Property

    Public ReadOnly Property EmployeeDefaultAddressValidUntil() As System.Nullable(Of Date)
        Get
            Return _employeeDefaultAddress?.ValidUntil
        End Get
    End Property

    Public ReadOnly Property EmployeeDefaultAddressVisibilityLevel() As String
        Get
            ' A missing address falls back to Jeder, so the text shown is the name of that level
            ' and never an empty string.
            Dim sichtbarkeit As Sichtbarkeitslevel = If(_employeeDefaultAddress?.VisibilityLevel, Sichtbarkeitslevel.Jeder)

            Return _enumNameService.GetName(sichtbarkeit)
        End Get
    End Property

    Public ReadOnly Property EmployeeDefaultAddressNullText As String
        Get
            ' NullText comes from the address model; with no default address it is Nothing.
            Return _employeeDefaultAddress?.NullText
        End Get
    End Property

    Public ReadOnly Property EmployeeDefaultAddressIsEmpty() As Boolean
        Get
            ' A missing default address counts as empty.
            Return If(_employeeDefaultAddress?.IsEmpty, True)
        End Get
    End Property

#End Region

#Region "Employee.Property"

    Public Sub AddProperty()
        ' The new entry gets a fresh key, the current employee and employment keys, the
        ' Eigenschaft type and today's date without time as its start. It is registered with the
        ' repository before it enters the bound list. Selecting it then raises every dependent
        ' property, including CanDeleteEmployeeProperty. EmployeeProperties must not be Nothing
        ' here.
        Dim newProperty As Models.EmployeesAdministration.Employee.AttributeSkill = New Models.EmployeesAdministration.Employee.AttributeSkill With {
            .EmployeeAttributeSkillUID = System.Guid.NewGuid,
            .EmployeeUID = Me.EmployeeUID,
            .EmploymentUID = Me.EmploymentUID,
            .CompanyAttributeSkillType = PropertyTyp.Eigenschaft,
            .ValidFrom = Date.Now.Date
        }

        Me._employeePropertyRepository.Add(newProperty)
        Me.EmployeeProperties.Add(newProperty)

        Me.EmployeeProperty = newProperty
        ' HasChanges is set directly here. OnEmployeePropertyChanged is not used, so the new entry
        ' reaches the repository through Add rather than MarkAsChanged.
        Me.HasChanges = True
    End Sub

    Public Sub DeleteProperty()
        ' The index is taken before removal so the selection can move to a neighbour. With three
        ' entries, deleting index 2 leaves a count of 2, so Min(2, 1) selects the new last item.
        ' Deleting index 0 selects the item that moved into slot 0. Deleting the only entry gives
        ' Min(0, -1) = -1 and clears the selection. Call only when CanDeleteEmployeeProperty is
        ' True.
        Dim index As Integer = Me.EmployeeProperties.IndexOf(Me.EmployeeProperty)

        ' The repository deletion uses the entry while it is still selected. Removal from the
        ' bound list follows, and the selection is reassigned only after both.
        Me._employeePropertyRepository.Delete(Me.EmployeeProperty)
        ' Remove uses the entry's Equals and removes the first match. The selection field still
        ' points at the removed entry until the next lines replace it.
        Me.EmployeeProperties.Remove(Me.EmployeeProperty)

        index = Math.Min(index, Me.EmployeeProperties.Count - 1)
        Me.EmployeeProperty = If(index >= 0, Me.EmployeeProperties(index), Nothing)
        ' Raised here as well because the EmployeeProperty setter notifies only when the selection
        ' actually changes.
        OnPropertyChanged("CanDeleteEmployeeProperty")
        ' As in AddProperty, HasChanges is set directly rather than through
        ' OnEmployeePropertyChanged.
        Me.HasChanges = True
    End Sub

    ''' <summary>
    ''' In this region only the EmployeeProperties setter assigns this, making it True whenever a
    ''' list exists.
    ''' </summary>
    Public Property CanAddEmployeeProperty() As Boolean
        Get
            Return _canAddEmployeeProperty
        End Get
        Set
            If Not Equals(_canAddEmployeeProperty, Value) Then
                _canAddEmployeeProperty = Value

                OnPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property CanDeleteEmployeeProperty() As Boolean
        Get
            ' A Nothing list counts as zero. Because the value is computed on each read,
            ' EmployeeProperties, EmployeeProperty and DeleteProperty raise this name explicitly.
            Return If(EmployeeProperties?.Count, 0) > 0 AndAlso
                   EmployeeProperty IsNot Nothing
        End Get
    End Property

    Public Property EmployeeProperties As ObjectModel.ObservableCollection(Of Models.EmployeesAdministration.Employee.AttributeSkill)
        Get
            Return _employeeProperties
        End Get
        Set
            ' The lists are compared by reference. Assigning the same collection again skips the
            ' whole block, so the selection is not reset to the first entry.
            If Not Equals(_employeeProperties, Value) Then
                _employeeProperties = Value

                OnPropertyChanged()

                ' Adding is allowed as soon as a list exists, even an empty one. The first entry
                ' is selected, or Nothing for an empty or missing list.
                CanAddEmployeeProperty = Value IsNot Nothing
                ' Assigning EmployeeProperty runs its setter, which raises every typed wrapper for
                ' the new selection. FirstOrDefault gives Nothing for an empty list.
                EmployeeProperty = If(Value Is Nothing, Nothing, Value.FirstOrDefault)

                ' This is raised again after the selection because the EmployeeProperty setter
                ' raises it only when the selection changes. The selection does not change when
                ' both the old and the new one are Nothing.
                OnPropertyChanged("CanDeleteEmployeeProperty")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the selected entry re-raises every wrapper over it, because those wrappers have no
    ''' change events of their own.
    ''' </summary>
    Public Property EmployeeProperty() As Models.EmployeesAdministration.Employee.AttributeSkill
        Get
            Return _employeeProperty
        End Get
        Set
            ' Reselecting the same entry raises nothing, even if its fields were edited in place,
            ' unless the model's Equals says otherwise.
            If Not Equals(_employeeProperty, Value) Then
                _employeeProperty = Value

                OnPropertyChanged("EmployeeProperty")

                OnPropertyChanged("EmployeePropertyValueAsString")
                OnPropertyChanged("EmployeePropertyValue")

                OnPropertyChanged("EmployeePropertyValueAsBoolean")
                OnPropertyChanged("EmployeePropertyValueAsDate")
                OnPropertyChanged("EmployeePropertyValueAsGuid")
                OnPropertyChanged("EmployeePropertyValueAsInteger")
                OnPropertyChanged("EmployeePropertyValueAsNumeric")
                OnPropertyChanged("EmployeePropertyValueAsString")

                OnPropertyChanged("EmployeePropertyRemark")
                OnPropertyChanged("EmployeePropertyValidFrom")
                OnPropertyChanged("EmployeePropertyValidUntil")
                OnPropertyChanged("EmployeePropertyRemindingOn")
                OnPropertyChanged("EmployeePropertyStorno")
                OnPropertyChanged("EmployeePropertyKnowHow")
                OnPropertyChanged("EmployeePropertyRating")
                OnPropertyChanged("EmployeePropertyRatingText")
                OnPropertyChanged("EmployeePropertyProgress")
                OnPropertyChanged("EmployeePropertyTarget")
                OnPropertyChanged("EmployeePropertyPoints")

                OnPropertyChanged("CanDeleteEmployeeProperty")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises only the calling property's name. The other typed views over the same Value string
    ''' are not notified by the typed setters. If no entry is selected, nothing is marked and
    ''' HasChanges is left as it was.
    ''' </summary>
    Private Sub OnEmployeePropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        ' The setters below check the selection before calling here, so from them the entry is
        ' always marked.
        If _employeeProperty IsNot Nothing Then
            _employeePropertyRepository.MarkAsChanged(_employeeProperty)
            OnPropertyChanged(propertyName)
            HasChanges = True
        End If
    End Sub

    ''' <summary>
    ''' Writes through this private property raise the typed views but do not mark the entry in the
    ''' repository or set HasChanges. Only the public typed setters below record an edit.
    ''' </summary>
    Private Property EmployeePropertyValue As String
        Get
            ' This is Nothing when no entry is selected or when the entry has no value yet.
            Return _employeeProperty?.Value
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyValue, Value) Then
                ' Writing the raw text changes what every typed view parses, so each of them is
                ' raised again below.
                _employeeProperty.Value = Value

                OnPropertyChanged()
                OnPropertyChanged("EmployeePropertyValueAsBoolean")
                OnPropertyChanged("EmployeePropertyValueAsDate")
                OnPropertyChanged("EmployeePropertyValueAsGuid")
                OnPropertyChanged("EmployeePropertyValueAsInteger")
                OnPropertyChanged("EmployeePropertyValueAsNumeric")
                OnPropertyChanged("EmployeePropertyValueAsString")
            End If
        End Set
    End Property

    Public Property EmployeePropertyValueAsDate() As Date
        Get
            ' A Nothing value makes TryParse return False without throwing, so an entry without a
            ' value reads as Date.MinValue.
            Dim dateValue As Date

            ' Parsing uses the invariant culture with no styles. Text written by the setter
            ' round-trips. A value stored in day-first order reads as Date.MinValue when its first
            ' number is above 12, and with day and month swapped otherwise.
            If Not Date.TryParse(Me._employeeProperty?.Value,
                                 System.Globalization.CultureInfo.InvariantCulture,
                                 System.Globalization.DateTimeStyles.None, dateValue) Then

                dateValue = Nothing
            End If

            Return dateValue
        End Get
        Set
            ' The guard compares against the parsed value. If the stored text cannot be parsed,
            ' the getter gives Date.MinValue, so assigning Date.MinValue leaves the unparsable
            ' text in place and records no edit.
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyValueAsDate, Value) Then
                ' The invariant "d" format writes month/day/year with a four-digit year and drops
                ' any time part. The getter must keep reading with the invariant culture to
                ' round-trip this text.
                _employeeProperty.Value = Value.ToString("d", System.Globalization.CultureInfo.InvariantCulture)

                OnEmployeePropertyChanged()
            End If
        End Set
    End Property

    Public Property EmployeePropertyValueAsNumeric() As Double
        Get
            Dim numericValue As Double

            ' NumberStyles.Number allows a sign, surrounding whitespace, a decimal point and
            ' thousands separators, but no exponent. In the invariant culture "1,234.5" reads as
            ' 1234.5, and "1e3" fails and reads as 0.
            If Not Double.TryParse(Me._employeeProperty?.Value,
                                   System.Globalization.NumberStyles.Number,
                                   System.Globalization.CultureInfo.InvariantCulture, numericValue) Then

                numericValue = 0.0
            End If

            Return numericValue
        End Get
        Set
            ' As with the date view, an unparsable stored value reads as 0. Assigning 0 to such an
            ' entry writes nothing and keeps the old text.
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyValueAsNumeric, Value) Then
                ' Written back without grouping, so 1234.5 is stored as "1234.5".
                _employeeProperty.Value = Value.ToString(System.Globalization.CultureInfo.InvariantCulture)

                OnEmployeePropertyChanged()
            End If
        End Set
    End Property

    Public Property EmployeePropertyValueAsInteger() As Integer
        Get
            Dim integerValue As Integer

            ' The same Number styles apply, so "1,234" reads as 1234. A decimal point is accepted
            ' only when the fraction is zero: "12.0" gives 12, while "12.5", as the numeric view
            ' writes it, fails and reads as 0.
            If Not Integer.TryParse(Me._employeeProperty?.Value,
                                    System.Globalization.NumberStyles.Number,
                                    System.Globalization.CultureInfo.InvariantCulture, integerValue) Then

                integerValue = 0
            End If

            Return integerValue
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyValueAsInteger, Value) Then
                _employeeProperty.Value = Value.ToString(System.Globalization.CultureInfo.InvariantCulture)

                OnEmployeePropertyChanged()
            End If
        End Set
    End Property

    Public Property EmployeePropertyValueAsBoolean() As Boolean
        Get
            Dim booleanValue As Boolean

            ' The return value is not needed because Boolean.TryParse sets the result to False on
            ' failure. Case and surrounding whitespace are ignored, so "true" and " TRUE " read as
            ' True, while "1", "yes" and Nothing read as False.
            Boolean.TryParse(Me._employeeProperty?.Value, booleanValue)

            Return booleanValue
        End Get
        Set
            ' An unparsable stored value reads as False, so assigning False to it writes nothing
            ' and keeps the original text.
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyValueAsBoolean, Value) Then
                ' Stored as "True" or "False", which the getter parses back.
                _employeeProperty.Value = Value.ToString

                OnEmployeePropertyChanged()
            End If
        End Set
    End Property

    Public Property EmployeePropertyValueAsGuid() As Guid
        Get
            Dim guidValue As Guid

            ' Guid.TryParse accepts the usual text forms, with or without hyphens, braces or
            ' parentheses. Anything else, including Nothing, reads as Guid.Empty.
            If Not Guid.TryParse(Me._employeeProperty?.Value, guidValue) Then
                guidValue = Guid.Empty
            End If

            Return guidValue
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyValueAsGuid, Value) Then
                ' Guid.ToString writes the hyphenated 36-character form, which the getter parses
                ' back.
                _employeeProperty.Value = Value.ToString

                OnEmployeePropertyChanged()
            End If
        End Set
    End Property

    Public Property EmployeePropertyValueAsString() As String
        Get
            Return _employeeProperty?.Value
        End Get
        Set
            ' Compares against the raw field, which is the same text the getter returns.
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(Me._employeeProperty.Value, Value) Then
                _employeeProperty.Value = Value

                OnEmployeePropertyChanged()
            End If
        End Set
    End Property

    Public Property EmployeePropertyRemark As String
        Get
            Return _employeeProperty?.Remark
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyRemark, Value) Then
                _employeeProperty.Remark = Value

                OnEmployeePropertyChanged()
            End If
        End Set
    End Property

    Public Property EmployeePropertyValidFrom() As System.Nullable(Of Date)
        Get
            Return Me._employeeProperty?.ValidFrom
        End Get
        Set
            ' These date wrappers keep any time part of the value they are given. Only AddProperty
            ' sets ValidFrom to a date without time.
            If Me._employeeProperty IsNot Nothing AndAlso
               Not Equals(Me.EmployeePropertyValidFrom, Value) Then
                Me._employeeProperty.ValidFrom = Value

                Me.OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Property EmployeePropertyValidUntil() As System.Nullable(Of Date)
        Get
            Return Me._employeeProperty?.ValidUntil
        End Get
        Set
            If Me._employeeProperty IsNot Nothing AndAlso
               Not Equals(Me.EmployeePropertyValidUntil, Value) Then
                Me._employeeProperty.ValidUntil = Value

                Me.OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Property EmployeePropertyRemindingOn As System.Nullable(Of Date)
        Get
            Return _employeeProperty?.RemindingOn
        End Get
        Set
            ' Assigning Nothing clears the reminder. Nothing compared with Nothing counts as
            ' unchanged, so clearing an already empty reminder records no edit.
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyRemindingOn, Value) Then
                _employeeProperty.RemindingOn = Value

                OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Property EmployeePropertyStorno As Boolean
        Get
            ' This reads False when no entry is selected, and the setter then ignores writes.
            ' Toggling the flag without a selection has no effect.
            Return If(_employeeProperty?.Storno, False)
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyStorno, Value) Then
                _employeeProperty.Storno = Value

                OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Property EmployeePropertyKnowHow As String
        Get
            Return _employeeProperty?.KnowHow
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyKnowHow, Value) Then
                _employeeProperty.KnowHow = Value

                OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Property EmployeePropertyRating As Integer
        Get
            ' Rating, Progress, Target and Points read 0 when no entry is selected. Their setters
            ' store any integer as given.
            Return If(_employeeProperty?.Rating, 0)
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyRating, Value) Then
                ' Rating and RatingText are stored independently. Changing one raises only its own
                ' name and leaves the other as it was.
                _employeeProperty.Rating = Value

                OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Property EmployeePropertyRatingText As String
        Get
            Return _employeeProperty?.RatingText
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyRatingText, Value) Then
                _employeeProperty.RatingText = Value

                OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Property EmployeePropertyProgress As Integer
        Get
            Return If(_employeeProperty?.Progress, 0)
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyProgress, Value) Then
                _employeeProperty.Progress = Value

                OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Property EmployeePropertyTarget As Integer
        Get
            Return If(_employeeProperty?.Target, 0)
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyTarget, Value) Then
                _employeeProperty.Target = Value

                OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Property EmployeePropertyPoints As Integer
        Get
            Return If(_employeeProperty?.Points, 0)
        End Get
        Set
            If _employeeProperty IsNot Nothing AndAlso
               Not Equals(EmployeePropertyPoints, Value) Then
                _employeeProperty.Points = Value

                OnEmployeePropertyChanged
            End If
        End Set
    End Property

    Public Sub AddEditEmployment(anualData As Models.EmployeesAdministration.Employment.AnualData)
    End Sub

#End Region

#Region "Employee.Employment"

    Public Sub RefreshEmploymentBaseData()
        ' This delegates to LoadDataEmploymentBaseData; nothing here changes the selected
        ' employment itself.
        LoadDataEmploymentBaseData()
    End Sub

    Public Sub DeleteEmployment()

    End Sub

    Public Property Employments As ObjectModel.ObservableCollection(Of Models.EmployeesAdministration.Employment.Employment)
        Get
            Return _employments
        End Get
        Set
            ' Unlike EmployeeProperties, replacing this list does not select an entry, update
            ' CanAddEmployment or raise CanDeleteEmployment.
            If Not Equals(_employments, Value) Then
                _employments = Value

                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The description, state and header colour are recomputed before the dependent names are
    ''' raised. Bindings that refresh on those notifications therefore see values for the new
    ''' employment.
    ''' </summary>
    Public Property Employment As Models.EmployeesAdministration.Employment.Employment
        Get
            Return _employment
        End Get
        Set
            If Not Equals(_employment, Value) Then
                _employment = Value

                ' The Employment name is raised before the three derived values are recomputed. A
                ' handler reacting to this name alone still reads the previous description, state
                ' and colour.
                OnPropertyChanged()
                ' The derived values go through their setters, which raise only when the value
                ' differs. Switching between two employments with the same description raises
                ' nothing for it.
                EmploymentDescription = GetEmploymentDescription(Me.Employment)
                EmploymentState = GetEmploymentState(Me.Employment)
                EmploymentHeaderColor = GetEmploymentColor(Me.Employment)


                ' Each name below is raised whether or not its value differs between the old and
                ' the new employment, so every binding over the employment's fields reads again.
                OnPropertyChanged("EmploymentTitle")
                OnPropertyChanged("EmploymentId")
                OnPropertyChanged("EmploymentState")

                OnPropertyChanged("EmploymentEmployeeSortGroupUID")
                OnPropertyChanged("EmploymentSortPrefix")
                OnPropertyChanged("EmploymentSortId")
                OnPropertyChanged("EmploymentEmployeeGroupUID")
                OnPropertyChanged("EmploymentEmployeeType")
                OnPropertyChanged("EmploymentEmployeeCategory")
                OnPropertyChanged("EmploymentVisibilityRight")

                OnPropertyChanged("EmploymentCostCenterUID")
                OnPropertyChanged("EmploymentCalculationModelUID")
                OnPropertyChanged("EmploymentCompanyUID")
                OnPropertyChanged("EmploymentTaxDataUID")
                OnPropertyChanged("EmploymentSocialInsuranceDataUID")
                OnPropertyChanged("EmploymentNote")

                OnPropertyChanged("EmploymentBossUID")
                OnPropertyChanged("EmploymentPosition")
                OnPropertyChanged("EmploymentInstructorUID1")
                OnPropertyChanged("EmploymentInstructorUID2")
                OnPropertyChanged("EmploymentJudgeUID1")
                OnPropertyChanged("EmploymentJudgeUID2")
                OnPropertyChanged("EmploymentStampmodelUID")

                OnPropertyChanged("EmploymentExportLohnManagerEmployeeId")
                OnPropertyChanged("EmploymentExportLohnManagerEmploymentId")
                OnPropertyChanged("EmploymentExportDatev")
                OnPropertyChanged("EmploymentExportServiceNumber")

                OnPropertyChanged("EmploymentStopLightHoursMinus2")
                OnPropertyChanged("EmploymentStopLightHoursMinus1")
                OnPropertyChanged("EmploymentStopLightHoursPlus1")
                OnPropertyChanged("EmploymentStopLightHoursPlus2")

                OnPropertyChanged("EmploymentTimeAccountType")
                OnPropertyChanged("EmploymentShowInAushangManager")

                OnPropertyChanged("EmploymentDefaultCompanyUID")
                OnPropertyChanged("EmploymentDefaultDepartmentUID")
                OnPropertyChanged("EmploymentDefaultWorkplaceUID")
                OnPropertyChanged("EmploymentDefaultActivityUID")

                OnPropertyChanged("EmploymentStorno")
                OnPropertyChanged("EmploymentApplicationForLeaveToUID")
                OnPropertyChanged("EmploymentTimeAccountStart")
                OnPropertyChanged("EmploymentTimeAccountEnd")
                OnPropertyChanged("EmploymentEntryState")

                OnPropertyChanged("EmploymentYearDaysMax")
                OnPropertyChanged("EmploymentYearDaysMin")
                OnPropertyChanged("EmploymentMonthDaysMax")
                OnPropertyChanged("EmploymentMonthDaysMin")
                OnPropertyChanged("EmploymentWeekDaysMax")
                OnPropertyChanged("EmploymentWeekDaysMin")

                OnPropertyChanged("EmploymentMonthPaymentMax")
                OnPropertyChanged("EmploymentMonthPaymentMin")
                OnPropertyChanged("EmploymentYearHoursMax")
                OnPropertyChanged("EmploymentYearHoursMin")
                OnPropertyChanged("EmploymentMonthHoursMax")
                OnPropertyChanged("EmploymentMonthHoursMin")
                OnPropertyChanged("EmploymentWeekHoursMax")
                OnPropertyChanged("EmploymentWeekHoursMin")

                OnPropertyChanged("EmploymentSortText")
                OnPropertyChanged("EmploymentSpeechOutput")
                OnPropertyChanged("EmploymentDocumentFolder")
                OnPropertyChanged("EmploymentDocumentPrefix")
                OnPropertyChanged("EmploymentDocumentSuffix")

                OnPropertyChanged("EmploymentColor")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Employment setter does nothing when the same instance is assigned again. This re-derives
    ''' the header values after edits to the current employment without changing the selection.
    ''' </summary>
    Public Sub RefreshEmpoymentParameters()
        ' Each derived value is recomputed from the current employment. Edits made in place to its
        ' fields therefore reach the header after this call.
        EmploymentDescription = GetEmploymentDescription(Me.Employment)
        EmploymentState = GetEmploymentState(Me.Employment)
        EmploymentHeaderColor = GetEmploymentColor(Me.Employment)

        ' EmploymentState is raised without condition here, while the description and colour raise
        ' only if their setters see a difference. None of the other employment wrappers is raised
        ' again.
        OnPropertyChanged("EmploymentState")

    End Sub

    Public Property CanAddEmployment() As Boolean
        Get
            Return _canAddEmployment
        End Get
        Set
            ' This flag is assigned from outside this region and notifies only when its value
            ' actually changes.
            If Not Equals(_canAddEmployment, Value) Then
                _canAddEmployment = Value

                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is computed on read and has no change event of its own.
    ''' </summary>
    Public ReadOnly Property CanDeleteEmployment() As Boolean
        Get
            ' A Nothing list counts as zero entries. Both an entry in the list and a selected
            ' employment are needed for True.
            Return If(Employments?.Count, 0) > 0 AndAlso
                   Employment IsNot Nothing
        End Get
    End Property

    Public Property EmploymentDescription As String
        Get
            Return _employmentDescription
        End Get
        Set
            ' The comparison is ordinal. Nothing and an empty description count as different and
            ' raise a notification.
            If Not Equals(_employmentDescription, Value) Then
                _employmentDescription = Value

                OnPropertyChanged()
            End If
        End Set
    End Property

    Public Property EmploymentHeaderColor As Color
        Get
            Return _employmentHeaderColor
        End Get
        Set
            ' System.Drawing.Color equality also compares whether a colour is named. A named
            ' colour and the same ARGB value made with FromArgb count as different and raise a
            ' notification.
            If Not Equals(_employmentHeaderColor, Value) Then
                _employmentHeaderColor = Value

                OnPropertyChanged()
            End If
        End Set
    End Property


#End Region

End Class
