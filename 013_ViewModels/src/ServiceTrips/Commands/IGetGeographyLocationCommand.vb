' Resolves a Geography asynchronously from a postcode and a street, both passed as strings.
Imports ViewModels.Command.Interface

Namespace ServiceTrips.Commands
    Public Interface IGetGeographyLocationCommand

        Function GetLocation(Postcode As String, Street As String) As Task(Of Models.ServiceTrips.Geography)

    End Interface
End Namespace
