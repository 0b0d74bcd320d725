' Wraps one WageElementAssignment for data binding, reading from it and writing edits straight
' into it. The Amount, Factor and CostsFactor setters keep Figure equal to Amount times Factor and
' Costs equal to Figure times CostFactor, recomputing them whenever an input changes. Each real
' change invokes the constructor's callback with the assignment, then raises change notification
' for the edited property and any derived ones. Assigning a value equal to the current one does
' nothing.
Imports System.Runtime.CompilerServices
Imports Models.EmployeesAdministration

Namespace WageElements
Public Class WageElementAssignmentViewModel
    Inherits ViewModelBase

    Private _assignment As WageElementAssignment
    Private _onAssignmentChanged As Action(Of WageElementAssignment)

    Public ReadOnly Property Assignment As WageElementAssignment
        Get
            Return _assignment
        End Get
    End Property

    ''' <summary>
    ''' The callback is invoked on every change without a null check, so it must not be Nothing.
    ''' </summary>
    Public Sub New(assignment As WageElementAssignment,
                   onAssignmentChanged As Action(Of WageElementAssignment))
        _assignment = assignment
        _onAssignmentChanged = onAssignmentChanged
    End Sub

    Public ReadOnly Property ElementName As String
        Get
            Return _assignment.WageElementName
        End Get
    End Property

    Public Property Amount As Integer
        Get
            Return _assignment.Amount
        End Get
        Set(value As Integer)
            If value <> _assignment.Amount Then
                _assignment.Amount = value
                ' Integer times Decimal yields Decimal; for example, Amount 3 and Factor 2.5 give
                ' Figure 7.5, and CostFactor 1.2 then gives Costs 9.0.
                _assignment.Figure = value * Factor
                _assignment.Costs = _assignment.Figure * _assignment.CostFactor
                OnElementChanged
                OnPropertyChanged("Figure")
                OnPropertyChanged("Costs")
            End If
        End Set
    End Property

    Public Property Factor As Decimal
        Get
            Return _assignment.Factor
        End Get
        Set(value As Decimal)
            If value <> _assignment.Factor Then
                _assignment.Factor = value
                ' The Amount getter still returns the stored amount here, because only the factor
                ' is being replaced.
                _assignment.Figure = value * Amount
                _assignment.Costs = _assignment.Figure * _assignment.CostFactor
                OnElementChanged
                OnPropertyChanged("Figure")
                OnPropertyChanged("Costs")
            End If
        End Set
    End Property

    Public ReadOnly Property Figure As Decimal
        Get
            Return _assignment.Figure
        End Get
    End Property

    Public Property CostsFactor As Decimal
        Get
            Return _assignment.CostFactor
        End Get
        Set(value As Decimal)
            If value <> _assignment.CostFactor Then
                _assignment.CostFactor = value
                ' Figure does not depend on CostFactor, so only Costs is recomputed and notified.
                _assignment.Costs = _assignment.Figure * value
                OnElementChanged
                OnPropertyChanged("Costs")
            End If
        End Set
    End Property

    Public ReadOnly Property Costs As Decimal
        Get
            Return _assignment.Costs
        End Get
    End Property

    Public Property ValidFrom As Date
        Get
            Return _assignment.ValidFrom
        End Get
        Set(value As Date)
            If value <> _assignment.ValidFrom Then
                _assignment.ValidFrom = value
                OnElementChanged
            End If
        End Set
    End Property

    Public Property ValidUntil As Date?
        Get
            Return _assignment.ValidUntil
        End Get
        Set(value As Date?)
            ' With a nullable Date, `<>` against Nothing yields Nothing, which `If` treats as
            ' False, so the comparison goes through IsDifferent.
            If IsDifferent(value, _assignment.ValidUntil) Then
                _assignment.ValidUntil = value
                OnElementChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' CallerMemberName supplies the calling setter's name, such as "Amount", so the edited
    ''' property is notified after the callback has run.
    ''' </summary>
    Private Sub OnElementChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        _onAssignmentChanged.Invoke(_assignment)
        OnPropertyChanged(propertyName)
    End Sub
End Class
End Namespace
