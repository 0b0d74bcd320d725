' Holds a reserved room with its business, category and group display data, and answers whether
' any of its reservations reports containing a given time span through the nested Reservation
' type.
Imports Models.Common

Namespace Rooms
    Public Class ReservedRoom
        Public Property Id As Guid
        Public Property Name As String
        Public Property Color As Integer
        Public Property BusinessId As Guid
        Public Property BusinessName As String
        Public Property BusinessColor As Integer
        Public Property BusinessSortId As Integer
        Public Property CategoryId As Guid?
        Public Property CategoryColor As Integer
        Public Property CategoryName As String
        Public Property GroupId As Guid?
        Public Property GroupColor As Integer
        Public Property GroupName As String
        Public Property Reservations As IEnumerable(Of Reservation)
#Region "Methods"
        ''' <summary>
        ''' Returns True at the first reservation whose Contains check passes for from and until. A
        ''' null or empty Reservations list gives False.
        ''' </summary>
        Public Function IsReserved(ByVal from As DateTime, until As DateTime) As Boolean
            If Reservations Is Nothing Then
                Return False
            End If
            For Each reserv As Reservation In Reservations
                If reserv.Contains(from, until) Then
                    Return True
                End If
            Next
            Return False
        End Function
#End Region

#Region "Classes"
        ''' <summary>
        ''' A DateSpan with its own Id, which IsReserved checks one by one.
        ''' </summary>
        Public Class Reservation
            Inherits DateSpan

            Public Property Id As Guid
        End Class
#End Region
    End Class
End Namespace
