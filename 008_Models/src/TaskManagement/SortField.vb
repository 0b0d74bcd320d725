' Holds one sort key and its direction for a list. Each setter compares with the stored value
' first, so FieldChanged and OrderChanged fire only on a real change.
Namespace TaskManagement
''' <summary>
''' Beschreibt einen Parameter zur Sortierung einer Liste. 
''' In solchen Sortierparametern kann jeweils nur ein Feld zugewiesen sein.
''' </summary>
Public Class SortField
    Public Event FieldChanged()
    Public Event OrderChanged()

    Private _field As SortFields
    Public Property Field As SortFields
        Get
            Return _field
        End Get
        Set(value As SortFields)
            ' The equality check suppresses the event when the same field is assigned again.
            If _field = value Then Return
            _field = value
            RaiseEvent FieldChanged()
        End Set
    End Property

    Private _order As SortOrders
    Public Property Order As SortOrders
        Get
            Return _order
        End Get
        Set(value As SortOrders)
            If _order = value Then Return
            _order = value
            RaiseEvent OrderChanged()
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' This assigns through the properties, so a non-default value raises the change events, but no
    ''' handler can be attached yet during construction.
    ''' </summary>
    Public Sub New(ByVal field As SortFields, order As SortOrders)
        Me.Field = field
        Me.Order = order
    End Sub
End Class

End Namespace
