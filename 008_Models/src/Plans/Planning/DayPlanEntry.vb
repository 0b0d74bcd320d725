' Holds one employment's plan and absence for a single day. It forwards change notifications from
' whichever Plan is currently assigned to HandlePropertyChanged.
Imports System.ComponentModel

Namespace Plans.Planning
    Public Class DayPlanEntry
        Inherits NotifierObject

        Public Property EmploymentId As Guid
        Public Property Day As Date
        Private _plan As Plan
        Public Property Plan As Plan
            Get
                Return _plan
            End Get
            Set(value As Plan)
                ' The handler is swapped only on a real change, so assigning the same plan again
                ' neither detaches nor duplicates the subscription.
                If Not Object.Equals(_plan, value) Then
                    NotifierObject.RemoveListeners(New INotifyPropertyChanged() {_plan}, AddressOf HandlePropertyChanged)
                    _plan = value
                    NotifierObject.AddListeners(New INotifyPropertyChanged() {_plan}, AddressOf HandlePropertyChanged)
                End If
            End Set
        End Property
        Public Property Absence As Employees.Absence
    End Class
End Namespace
