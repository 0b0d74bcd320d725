' Base for view models: it raises PropertyChanged with the caller's member name, offers
' ReportError, ReportInfo and ReportProgress events through which derived classes send messages,
' and tracks a busy flag. The IsDifferent overloads give property setters a null-aware change
' test. The remaining helpers trim strings and map empty Guids to Nothing.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public MustInherit Class ViewModelBase
    Implements INotifyPropertyChanged

#Region "Events"

    ''' <summary>
    ''' Each Report event is raised only through its protected On method, so its messages come from
    ''' derived classes.
    ''' </summary>
    Public Event ReportError(ByVal message As String)

    Protected Sub OnReportError(ByVal message As String)
        RaiseEvent ReportError(message)
    End Sub

    Public Event ReportInfo(ByVal message As String)

    Protected Sub OnReportInfo(ByVal message As String)
        RaiseEvent ReportInfo(message)
    End Sub

    Public Event ReportProgress(ByVal message As String)

    Protected Sub OnReportProgress(ByVal message As String)
        RaiseEvent ReportProgress(message)
    End Sub

#End Region

    Private _isBusy As Boolean

    Public Property IsBusy As Boolean
        Get
            Return Me._isBusy
        End Get
        Set(ByVal value As Boolean)
            ' Raises PropertyChanged only on a real change, so repeated assignments of the same
            ' flag stay silent.
            If value <> Me._isBusy Then
                Me._isBusy = value
                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Two Nothing values count as equal, exactly one Nothing counts as different, and otherwise
    ''' the wrapped values are compared; the same rule repeats for each nullable type below.
    ''' </summary>
    Protected Function IsDifferent(current As Guid?, newValue As Guid?) As Boolean

        If current Is Nothing AndAlso newValue Is Nothing Then Return False
        If current Is Nothing Then Return True
        If newValue Is Nothing Then Return True

        Return current.Value <> newValue.Value

    End Function

    Protected Function IsDifferent(current As Date?, newValue As Date?) As Boolean

        If current Is Nothing AndAlso newValue Is Nothing Then Return False
        If current Is Nothing Then Return True
        If newValue Is Nothing Then Return True

        Return current.Value <> newValue.Value

    End Function

    Protected Function IsDifferent(current As Integer?, newValue As Integer?) As Boolean

        If current Is Nothing AndAlso newValue Is Nothing Then Return False
        If current Is Nothing Then Return True
        If newValue Is Nothing Then Return True

        Return current.Value <> newValue.Value

    End Function

    Protected Function IsDifferent(current As Single?, newValue As Single?) As Boolean

        If current Is Nothing AndAlso newValue Is Nothing Then Return False
        If current Is Nothing Then Return True
        If newValue Is Nothing Then Return True

        Return current.Value <> newValue.Value

    End Function

    Protected Function IsDifferent(current As Double?, newValue As Double?) As Boolean

        If current Is Nothing AndAlso newValue Is Nothing Then Return False
        If current Is Nothing Then Return True
        If newValue Is Nothing Then Return True

        ' NaN is never equal to itself, so two NaN values count as different here.
        Return current.Value <> newValue.Value

    End Function

    Protected Function IsDifferent(current As TimeSpan?, newValue As TimeSpan?) As Boolean

        If current Is Nothing AndAlso newValue Is Nothing Then Return False
        If current Is Nothing Then Return True
        If newValue Is Nothing Then Return True

        Return current.Value <> newValue.Value

    End Function

    ''' <summary>
    ''' Null or whitespace input is returned as is; otherwise the string is cut to its first
    ''' maxLength characters, so "abcdef" with 4 gives "abcd". A negative maxLength makes Substring
    ''' throw for any non-blank string.
    ''' </summary>
    Public Function GetCuttedString(value As String, maxLength As Integer) As String

        If String.IsNullOrWhiteSpace(value) Then
            Return value
        ElseIf value.Length <= maxLength Then
            Return value
        Else
            Return value.Substring(0, maxLength)
        End If

    End Function

    Protected Function GetNullableGuid(value As Guid) As Guid?

        If value = Guid.Empty Then Return Nothing
        Return value

    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Overridable, so a derived class can extend notification; CallerMemberName fills in the
    ''' calling property's name when no name is passed.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


End Class
