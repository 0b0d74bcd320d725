' Holds address data with a completeness check, and maps calculation types to display labels that
' spell out each time formula.
Option Infer On
Option Explicit On
Option Strict On


Namespace ServiceTrips
    Public Class Address
        Public Property LinkTyp As HumanResourcesEnums.AdressLinkTypen
        Public Property LinkUID As Guid
        Public Property Postcode As String
        Public Property City As String
        Public Property Street As String
        ''' <summary>
        ''' True only when postcode, city and street all hold non-whitespace text; LinkTyp and
        ''' LinkUID are not checked.
        ''' </summary>
        Public ReadOnly Property IsComplete As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(Postcode) AndAlso
                    Not String.IsNullOrWhiteSpace(City) AndAlso
                    Not String.IsNullOrWhiteSpace(Street)
            End Get
        End Property
    End Class

    Public Class CalculationTyps
        Public Shared Function GetName(typ As CalculationTyp) As String
            Select Case typ
                Case CalculationTyp.EndMinusDurationResultsStart : Return "Ende - Dauer = Start"
                Case CalculationTyp.PlandurationMinusCalculateddurationResultsBreak : Return "Dauer(Plan) - Dauer(Berechn.) = Pause"
                Case CalculationTyp.PlandurationMinusCalculateddurationResultsRisk : Return "Dauer(Plan) - Dauer(Berechn.) = Risiko"
                Case CalculationTyp.PlandurationMinusCalculateddurationResultsRiskAndBreak : Return "Dauer(Plan) - Dauer(Berechn.) = ½Pause / ½Risiko"
                Case CalculationTyp.StartPlusDurationResultsEnd : Return "Start + Dauer = Ende"
                ' A type without a label falls back to its enum name, or to its number when the
                ' value is undefined.
                Case Else : Return typ.ToString
            End Select
        End Function
    End Class
End Namespace
