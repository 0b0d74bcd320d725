' Holds a city's numeric ID, name and country code as plain public fields.
Namespace Weather

    Public Class CityInfo
        Public ID As Integer
        Public Name As String
        Public CountryCode As String

    End Class

End Namespace
