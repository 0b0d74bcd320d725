' Looks up a postcode from a city name, and a city from a postcode.
Namespace Common
    Public Interface ISearchPostcodeCommad

        Function GetPostcodeFromCity(city As String) As String

        Function GetCityFromPostcode(postcode As String) As String

    End Interface
End Namespace
