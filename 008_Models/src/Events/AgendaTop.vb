' Stores one agenda entry's data and adds a check for an inverted time range and a shallow copy.
Namespace Events

    Public Class AgendaTop

        Public Property AgendaTopUID As Guid
        Public Property ParentTopUID As Guid?
        Public Property EventUID As Guid
        Public Property Color As Integer
        Public Property CreatedAt As Date
        Public Property CreatorUID As Guid
        Public Property [End] As Date?
        Public Property Id As Integer
        Public Property Name As String
        Public Property Note As String
        Public Property Shortname As String
        Public Property SortId As Integer
        Public Property Start As Date?
        Public Property Text As String

        ''' <summary>
        ''' True only if both times are set and End precedes Start, e.g. 10:00 to 09:30; equal or
        ''' missing times give False.
        ''' </summary>
        Public ReadOnly Property HasFaultyTime As Boolean
            Get
                If Me.Start.HasValue AndAlso Me.[End].HasValue Then
                    Return Me.[End].Value < Me.Start.Value
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' MemberwiseClone yields a field-by-field copy, and editing its properties leaves this
        ''' instance unchanged.
        ''' </summary>
        Public Function Copy() As AgendaTop
            Return DirectCast(Me.MemberwiseClone(), AgendaTop)
        End Function

    End Class

End Namespace
