Namespace Rooms.Commands

#Region "Support Classes"
    ''' <summary>
    ''' These are plain public fields with no change notification. Each name stays Nothing until it
    ''' is assigned.
    ''' </summary>
    Public Class ReservationLinkNames
        Public CustomerName As String
        Public ContactName As String
        Public EventName As String
        Public MeetingName As String
    End Class
#End Region ' Support Classes

End Namespace
