Imports HumanResourcesEnums

Namespace Cashbook

    ''' <summary>
    ''' Editable booking template for one line of a template set, linked through SetUID and
    ''' AccountUID. Every property except LorvatorAccountId compares before storing and raises
    ''' OnPropertyChanged only on a real change, so assigning the same value again notifies nobody.
    ''' The names passed are string literals and must match the property names exactly, or bound
    ''' views miss the update; keep them in step when renaming.
    ''' </summary>
    Public Class BookingTemplate
        Inherits NotifierObject

#Region "PrivateMembers"

        Private _templateUID As Guid
        Private _setUID As Guid
        Private _bookingText As String
        Private _bookingType As BuchungsTypen
        Private _expenses As Single
        Private _income As Single
        Private _sortId As Integer
        Private _visibility As Sichtbarkeitslevel
        Private _accountUID As Guid
        Private _accountName As String
        Private _accountNumber As Integer

#End Region

#Region "Properties"


        ''' <summary>
        ''' Gets/sets the TemplateUid (Primary Key)
        ''' </summary>
        ''' <value>
        ''' The template uid.
        ''' </value>
        Public Property TemplateUID As Guid
            Get
                Return _templateUID
            End Get
            Set(value As Guid)
                ' Store first, then notify, so handlers that read the property already see the new
                ' value.
                If _templateUID <> value Then
                    _templateUID = value
                    OnPropertyChanged("TemplateUID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the SetUID (Foreign Key for tBuchungsSätze)
        ''' </summary>
        ''' <value>
        ''' The set uid.
        ''' </value>
        Public Property SetUID As Guid
            Get
                Return _setUID
            End Get
            Set(value As Guid)
                If _setUID <> value Then
                    _setUID = value
                    OnPropertyChanged("SetUID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the Buchungstext.
        ''' </summary>
        ''' <value>
        ''' The booking text.
        ''' </value>
        Public Property BookingText As String
            Get
                Return _bookingText
            End Get
            Set(value As String)
                ' Shared String.Equals accepts Nothing on either side without throwing. Nothing
                ' and an empty string count as different, so switching between them raises a
                ' notification.
                If Not String.Equals(_bookingText, value) Then
                    _bookingText = value
                    OnPropertyChanged("BookingText")
                End If
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the type of the booking.
        ''' </summary>
        ''' <value>
        ''' The type of the booking.
        ''' </value>
        Public Property BookingType As BuchungsTypen
            Get
                Return _bookingType
            End Get
            Set(value As BuchungsTypen)
                If _bookingType <> value Then
                    _bookingType = value
                    OnPropertyChanged("BookingType")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the expense (Ausgaben).
        ''' </summary>
        ''' <value>
        ''' The expenses.
        ''' </value>
        Public Property Expenses As Single
            Get
                Return _expenses
            End Get
            Set(value As Single)
                ' Single is compared exactly here. NaN never equals itself, so assigning NaN
                ' raises a notification on every set, even when the field already holds NaN.
                If _expenses <> value Then
                    _expenses = value
                    OnPropertyChanged("Expenses")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the income (Einnahmen).
        ''' </summary>
        ''' <value>
        ''' The income.
        ''' </value>
        Public Property Income As Single
            Get
                Return _income
            End Get
            Set(value As Single)
                If _income <> value Then
                    _income = value
                    OnPropertyChanged("Income")
                End If
            End Set
        End Property


        ''' <summary>
        ''' Gets/sets the SortId for sorting.
        ''' </summary>
        ''' <value>
        ''' The sort identifier.
        ''' </value>
        Public Property SortId As Integer
            Get
                Return _sortId
            End Get
            Set(value As Integer)
                If _sortId <> value Then
                    _sortId = value
                    OnPropertyChanged("SortId")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the Visibility for filtering in foreignapplications or as user.
        ''' </summary>
        ''' <value>
        ''' The visibility.
        ''' </value>
        Public Property Visibility As Sichtbarkeitslevel
            Get
                Return _visibility
            End Get
            Set(value As Sichtbarkeitslevel)
                If _visibility <> value Then
                    _visibility = value
                    OnPropertyChanged("Visibility")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the AccountUid (Foreign Key for tKonten).
        ''' </summary>
        ''' <value>
        ''' The account uid.
        ''' </value>
        Public Property AccountUID As Guid
            Get
                Return _accountUID
            End Get
            Set(value As Guid)
                ' Changing the key does not update AccountName or AccountNumber; set them
                ' alongside, or the template keeps showing the previous account's data.
                If _accountUID <> value Then
                    _accountUID = value
                    OnPropertyChanged("AccountUID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets the name of the account.
        ''' </summary>
        ''' <value>
        ''' The name of the account.
        ''' </value>
        Public Property AccountName As String
            Get
                Return _accountName
            End Get
            Set(value As String)
                If Not String.Equals(_accountName, value) Then
                    _accountName = value
                    OnPropertyChanged("AccountName")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets the account number of the account.
        ''' </summary>
        ''' <value>
        ''' The account number.
        ''' </value>
        Public Property AccountNumber As Integer
            Get
                Return _accountNumber
            End Get
            Set(value As Integer)
                If _accountNumber <> value Then
                    _accountNumber = value
                    OnPropertyChanged("AccountNumber")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Foreign key to LorvatorAccount
        ''' </summary>
        ''' <value>
        ''' The lorvator account identifier.
        ''' </value>
        Public Property LorvatorAccountId As Guid?

#End Region

    End Class



End Namespace
