' Wraps a WageElementPaymentDate so its Day, DayOption and Month can be bound and edited. Each
' setter writes straight through to the wrapped object, and only when the value really changes it
' calls the owner's callback with the payment and then raises PropertyChanged for that property.
' The owner supplies the callback at construction, so it learns about every effective edit without
' subscribing to events.
Imports System.Runtime.CompilerServices
Imports Models.EmployeesAdministration

Namespace WageElements

    Public Class PaymentDateViewModel
        Inherits ViewModelBase

        Private _payment As WageElementPaymentDate
        Private _onPaymentChanged As Action(Of WageElementPaymentDate)

        Public ReadOnly Property Payment As WageElementPaymentDate
            Get
                Return Me._payment
            End Get
        End Property

        ''' <summary>
        ''' Both arguments are required. The payment is held by reference, so edits change the
        ''' caller's object directly.
        ''' </summary>
        Public Sub New(payment As WageElementPaymentDate, onPaymentChanged As Action(Of WageElementPaymentDate))

            If payment Is Nothing Then Throw New ArgumentNullException("payment")
            If onPaymentChanged Is Nothing Then Throw New ArgumentNullException("onPaymentChanged")

            Me._payment = payment
            Me._onPaymentChanged = onPaymentChanged

        End Sub

        Public Property Day As Byte
            Get
                Return Me._payment.Day
            End Get
            Set(value As Byte)
                ' The equality guard means a binding that writes back the same value triggers
                ' neither the callback nor a notification.
                If value <> Me._payment.Day Then
                    Me._payment.Day = value
                    Me.OnPaymentChanged
                End If
            End Set
        End Property

        Public Property DayOption As HumanResourcesEnums.WageElements.PaymentDayOptions
            Get
                Return Me._payment.DayOption
            End Get
            Set(value As HumanResourcesEnums.WageElements.PaymentDayOptions)
                If value <> Me._payment.DayOption Then
                    Me._payment.DayOption = value
                    Me.OnPaymentChanged
                End If
            End Set
        End Property

        Public Property Month As Byte
            Get
                Return Me._payment.Month
            End Get
            Set(value As Byte)
                If value <> Me._payment.Month Then
                    Me._payment.Month = value
                    Me.OnPaymentChanged
                End If
            End Set
        End Property

        ''' <summary>
        ''' CallerMemberName fills in the calling property's name, for example "Day" from Day's
        ''' setter. The owner's callback runs before the view is notified.
        ''' </summary>
        Private Sub OnPaymentChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            Me._onPaymentChanged.Invoke(Me._payment)
            Me.OnPropertyChanged(propertyName)
        End Sub

    End Class

End Namespace
