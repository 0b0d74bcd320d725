' Describes one service trip as a flat data object with no behaviour of its own. It holds category
' and group references, a link to the owning record, and start and destination address details
' with Geography locations. It also holds planned and actual times, and duration, distance, wage
' and cost figures.
Imports ExtensionMethods

Namespace ServiceTrips
    Public Class ServiceTrip
        Public Property TripUID As Guid
        Public Property CategoryUID As Guid?
        Public Property CategoryName As String
        Public Property GroupUID As Guid?
        Public Property GroupName As String
        Public Property CarPresenceStateUID As Guid?
        Public Property Name As String
        Public Property ShortName As String
        Public Property Color As Integer
        'Link
        Public Property LinkTyp As HumanResourcesEnums.DienstfahrtLinkTypen
        ''' <summary>
        ''' LinkUID is a non-nullable Guid, unlike StartLinkUID and DestinationLinkUID, so a trip
        ''' always carries some link value.
        ''' </summary>
        Public Property LinkUID As Guid
        Public Property StartLinkTyp As HumanResourcesEnums.AdressLinkTypen
        Public Property StartLinkUID As Guid?
        Public Property StartPostCode As String
        Public Property StartPlace As String
        Public Property StartStreet As String
        ''' <summary>Neuer Typ: Geography
        ''' Sql-Beispiel: geography::STGeomFromText('POINT(LONG LAT)', 4326)
        ''' Beispielwerte: "POINT(13.46833 52.51667)' / "POINT(-118.2658352000 34.0545383000)" / multipolygon
        ''' </summary>
        Public Property StartLocation As Geography
        ''' <summary>
        ''' StartTimePlan is a non-nullable Date, while StartTime is nullable, so a trip can have a
        ''' planned start without an actual one. The destination times follow the same pattern.
        ''' </summary>
        Public Property StartTimePlan As Date
        Public Property StartTime As Date?
        Public Property StartInfo As String

        Public Property DestinationLinkTyp As HumanResourcesEnums.AdressLinkTypen
        Public Property DestinationLinkUID As Guid?
        Public Property DestinationPostCode As String
        Public Property DestinationPlace As String
        Public Property DestinationStreet As String
        ''' <summary>
        ''' Uses the same Geography type as StartLocation, so callers can check CoordinatesSet
        ''' before relying on its POINT text.
        ''' </summary>
        Public Property DestinationLocation As Geography
        Public Property DestinationTimePlan As Date
        Public Property DestinationTime As Date?
        Public Property DestinationInfo As String
        ''' <summary>
        ''' Duration and distance each come as a planned and an actual Single. CalculatedDistance
        ''' and CaluclatedDuration below hold a third, separate pair.
        ''' </summary>
        Public Property PlannedDuration As Single
        Public Property Duration As Single
        Public Property PlannedDistance As Single
        Public Property Distance As Single
        Public Property SettlementTyp As HumanResourcesEnums.DienstfahrtenAbrechnungstypen
        Public Property WageDuration As Single
        Public Property WageDistance As Single
        Public Property CostsDuration As Single
        Public Property CostsDistance As Single
        Public Property CarPresenceTyp As HumanResourcesEnums.AutoPräsenzTyp
        Public Property DisplayInCalendar As HumanResourcesEnums.DienstfahrtInKalenderAnzeigen
        Public Property CalculatedDistance As Single
        ''' <summary>
        ''' CaluclatedDuration keeps its spelling as it stands. Renaming it changes the public
        ''' member name that callers bind to.
        ''' </summary>
        Public Property CaluclatedDuration As Single
        Public Property RiskAddition As Single
        Public Property BreakDuration As Single


#Region "Not used in Typescript"

#End Region

#Region "Extension Methods"

#End Region
    End Class
End Namespace
