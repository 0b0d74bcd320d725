' Holds an optional longitude and latitude pair and turns it into well-known-text POINT notation,
' which puts longitude first, for use as a geography value such as the trip start and destination
' locations. CoordinatesSet is true only when both values are present.
Namespace ServiceTrips

    Public Class Geography

#Region "Constructors"

        Public Sub New(ByVal longitude As Double?, ByVal latitude As Double?)
            Me.Longitude = longitude
            Me.Latitude = latitude
        End Sub

        Public Sub New()

        End Sub

        Public Shared Function Create(ByVal longitude As Double?, ByVal latitude As Double?) As Geography
            Return New Geography(longitude, latitude)
        End Function

#End Region

#Region "Properties"

        Public Property Longitude As Double?
        Public Property Latitude As Double?
        Public ReadOnly Property CoordinatesSet As Boolean
            Get
                Return Me.Longitude.HasValue AndAlso Me.Latitude.HasValue
            End Get
        End Property
#End Region

#Region "ToString"

        Public Overrides Function ToString() As String
            ' Argument {1} is Longitude and {0} is Latitude, so the order is longitude then
            ' latitude. Replace turns culture decimal commas into dots. For example, under a comma
            ' culture the text "POINT(13,46833 52,51667)" becomes "POINT(13.46833 52.51667)".
            Return String.Format("POINT({1} {0})", Me.Latitude.ToString(), Me.Longitude.ToString()).Replace(",", ".")
        End Function

#End Region

    End Class

End Namespace
