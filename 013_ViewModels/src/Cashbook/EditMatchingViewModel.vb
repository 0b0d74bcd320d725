' Exposes the fields of one Matching for editing, writing each change straight into that instance
' and then handing the same instance to the callback supplied at construction. Every setter first
' compares against the stored value, so the callback fires only on a real change and repeated
' assignments of the same value stay silent. The category and group links are nullable on the
' Matching but appear here as plain Guid values.
Imports Models.Cashbook
Imports HumanResourcesEnums

Namespace Cashbook
  Public Class EditMatchingViewModel
    Inherits ViewModelBase

    Private _matching As Matching
    Private _onMatchingChanged As Action(Of Matching)

    ''' <summary>
    ''' Both arguments are required; rejecting null here lets every getter and setter use the fields
    ''' without further null tests.
    ''' </summary>
    Public Sub New(matching As Matching, onMatchingChanged As Action(Of Matching))
      If matching Is Nothing Then
        Throw New ArgumentNullException("matching")
      End If

      If onMatchingChanged Is Nothing Then
        Throw New ArgumentNullException("onMatchingChanged")
      End If

      _matching = matching
      _onMatchingChanged = onMatchingChanged
    End Sub

    ''' <summary>
    ''' Returns the wrapped instance itself, so edits made through this view model are visible to
    ''' anything holding that instance.
    ''' </summary>
    Public ReadOnly Property Matching As Matching
      Get
        Return _matching
      End Get
    End Property

    Public Property Accountnumber1 As Integer
      Get
        Return _matching.Accountnumber1
      End Get
      Set(value As Integer)
        If _matching.Accountnumber1 <> value Then
          _matching.Accountnumber1 = value
          ' The callback runs after the field is updated, so it sees the new value on the instance
          ' it receives.
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

    Public Property Accountnumber2 As Integer
      Get
        Return _matching.Accountnumber2
      End Get
      Set(value As Integer)
        If _matching.Accountnumber2 <> value Then
          _matching.Accountnumber2 = value
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

    Public Property AccountOperator As HumanResourcesEnums.Cashbook.Matchings.AccountOperators
      Get
        Return _matching.AccountOperator
      End Get
      Set(value As HumanResourcesEnums.Cashbook.Matchings.AccountOperators)
        If _matching.AccountOperator <> value Then
          _matching.AccountOperator = value
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

    Public Property CategoryId As Guid
      Get
        ' An unset category reads as Guid.Empty, so the bound value is never null.
        Return If(_matching.AccountCategoryId, Guid.Empty)
      End Get
      Set(value As Guid)
        ' The incoming Guid goes through GetNullableGuid, and it is stored and the callback raised
        ' only when IsDifferent reports that it differs from the current nullable value.
        Dim newID As Guid? = GetNullableGuid(value)
        If IsDifferent(newID, _matching.AccountCategoryId) Then
          _matching.AccountCategoryId = newID
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

    Public Property CategoryOperator As HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators
      Get
        Return _matching.CategoryOperator
      End Get
      Set(value As HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators)
        If _matching.CategoryOperator <> value Then
          _matching.CategoryOperator = value
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

    Public Property GroupId As Guid
      Get
        Return If(_matching.AccountGroupId, Guid.Empty)
      End Get
      Set(value As Guid)
        ' Same conversion and change test as CategoryId, applied to the group link.
        Dim newID As Guid? = GetNullableGuid(value)
        If IsDifferent(newID, _matching.AccountGroupId) Then
          _matching.AccountGroupId = newID
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

    Public Property GroupOperator As HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators
      Get
        Return _matching.GroupOperator
      End Get
      Set(value As HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators)
        If _matching.GroupOperator <> value Then
          _matching.GroupOperator = value
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

    Public Property Factor As Single
      Get
        Return _matching.Factor
      End Get
      Set(value As Single)
        ' The comparison is exact, so any change to the Single, however small, counts and raises
        ' the callback.
        If _matching.Factor <> value Then
          _matching.Factor = value
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

    Public Property Name As String
      Get
        Return _matching.Name
      End Get
      Set(value As String)
        ' String.Equals is ordinal and case-sensitive, so a change only in letter case fires the
        ' callback, and Nothing and an empty string count as different.
        If Not String.Equals(_matching.Name, value) Then
          _matching.Name = value
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

    Public Property TargetCostCenterId As Guid
      Get
        Return _matching.TargetCostCenterId
      End Get
      Set(value As Guid)
        If _matching.TargetCostCenterId <> value Then
          _matching.TargetCostCenterId = value
          _onMatchingChanged.Invoke(_matching)
        End If
      End Set
    End Property

  End Class
End Namespace
