Imports HumanResourcesEnums

Namespace Cashbook
    ''' <summary>
    ''' Only Expenses, Income, Note and AccountNumber raise PropertyChanged. The other properties
    ''' change silently, so bound views do not refresh on them.
    ''' </summary>
    Public Class SplitBooking

        Inherits NotifierObject

        ''' <summary>
        '''     Gets or sets the split booking unique identifier.
        ''' </summary>
        Public Property SplitBookingUID As Guid

        ''' <summary>
        '''     Gets or sets the booking unique identifier.
        ''' </summary>
        Public Property BookingUID As Guid

        ''' <summary>
        '''     Gets or sets the costcenter unique identifier.
        ''' </summary>
        Public Property CostcenterUID As Guid

        ''' <summary>
        '''     Gets or sets the employment unique identifier.
        ''' </summary>
        Public Property EmploymentUID As Guid

        ''' <summary>
        '''     Gets or sets an enumeration that determines how this split booking is evaluated.
        ''' </summary>
        Public Property Evalutationtype As Auswertungsberücksichtigungen

        Private _expenses As Single
        ''' <summary>
        '''     Gets or sets the expenses.
        ''' </summary>
        Public Property Expenses As Single
            Get
                Return _expenses
            End Get
            Set(ByVal value As Single)
                ' Comparing before assigning means setting the same value again raises no event.
                ' Single compares exactly, and NaN <> NaN is True, so assigning NaN raises the
                ' event every time.
                If _expenses <> value Then
                    _expenses = value
                    ' The name passed must match the property name exactly, or listeners filtering
                    ' by name miss the change.
                    OnPropertyChanged("Expenses")
                End If
            End Set
        End Property

        Private _income As Single
        ''' <summary>
        '''     Gets or sets the income.
        ''' </summary>
        Public Property Income As Single
            Get
                Return _income
            End Get
            Set(ByVal value As Single)
                If _income <> value Then
                    _income = value
                    OnPropertyChanged("Income")
                End If
            End Set
        End Property

        Private _note As String
        ''' <summary>
        '''     Gets or sets the note.
        ''' </summary>
        Public Property Note As String
            Get
                Return _note
            End Get
            Set(ByVal value As String)
                ' The shared String.Equals accepts Nothing on either side. Nothing and "" count as
                ' different, so switching between them raises the event.
                If Not String.Equals(_note, value) Then
                    _note = value
                    OnPropertyChanged("Note")
                End If
            End Set
        End Property

        ''' <summary>
        '''     Gets or sets an enumeration that specifies the booking type.
        ''' </summary>
        Public Property Type As BuchungsTypen

        ''' <summary>
        '''     Gets or sets the money account unique identifier.
        ''' </summary>
        Public Property AccountUID As Guid

        ''' <summary>
        '''     Gets or sets the name of the account.
        ''' </summary>
        Public Property AccountName As String

        Private _accountNumber As Integer
        ''' <summary>
        '''     Gets or sets the account number.
        ''' </summary>
        Public Property AccountNumber As Integer
            Get
                Return _accountNumber
            End Get
            Set(ByVal value As Integer)
                If _accountNumber <> value Then
                    _accountNumber = value
                    OnPropertyChanged("AccountNumber")
                End If
            End Set
        End Property

    End Class
End Namespace
