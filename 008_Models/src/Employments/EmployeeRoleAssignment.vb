' Links an employment to a role for a validity window whose bounds may be Nothing, and raises
' ValidTimeSpanChanged when either bound really changes. Both setters go through IsDifferent and
' raise the event only after the new value is stored, so listeners read the updated window.
Imports System

Namespace Employments
Public Class EmployeeRoleAssignment

    Public Event ValidTimeSpanChanged(sender As EmployeeRoleAssignment)

    Private _validFrom As DateTime?
    Private _validTo As DateTime?

    Public Property AssignmentUID As Guid

    Public Property EmploymentUID As Guid

    Public Property RoleUID As Guid

    Public Property RoleColor As Integer

    Public Property RoleName As String

    Public Property RoleSortId As Integer

    Public Property ValidFrom As DateTime?
        Get
            Return _validFrom
        End Get
        Set(value As DateTime?)
            ' Assigning the current value again raises no event.
            If IsDifferent(_validFrom, value) Then
                _validFrom = value
                RaiseEvent ValidTimeSpanChanged(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Two Nothings count as equal; Nothing against a date counts as different. For example,
    ''' Nothing then Nothing gives False, and two equal dates give False.
    ''' </summary>
    Private Function IsDifferent(current As DateTime?, newValue As DateTime?) As Boolean
        If Not current.HasValue AndAlso Not newValue.HasValue Then Return False
        Return Not current.HasValue OrElse Not newValue.HasValue OrElse current.Value <> newValue.Value
    End Function

    Public Property ValidTo As DateTime?
        Get
            Return _validTo
        End Get
        Set(value As DateTime?)
            If IsDifferent(_validTo, value) Then
                _validTo = value
                RaiseEvent ValidTimeSpanChanged(Me)
            End If
        End Set
    End Property

End Class

End Namespace
