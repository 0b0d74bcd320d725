Imports Models.Repositories
Imports HumanResourcesEnums

Namespace Employees
Public Interface IAbsencesRepository
    ''' <summary>
    ''' Request is the only write member here. GetAbsence returns null for an unknown id.
    ''' GetAbsences treats Nothing and an empty list alike for states and types, so Nothing means no
    ''' filter rather than no match.
    ''' </summary>
    Sub Request(ByVal request As AbsenceRequest)
    ''' <summary>
    ''' Gets the absence reasons for the given types
    ''' </summary>
    ''' <param name="types">The type ids</param>
    ''' <returns>The reasons if found</returns>
    Function GetReasons(ByVal types As IEnumerable(Of FehlgrundTyp)) As IEnumerable(Of AbsenceReason)

    ''' <summary>
    ''' Gets a unique absence
    ''' </summary>
    ''' <param name="absenceUID">The absence's unique identifier</param>
    ''' <returns>The absence with the given id, otherwise null</returns>
    Function GetAbsence(ByVal absenceUID As Guid) As Absence

#Region "Quick access"

    ''' <summary>
    ''' Gets the absences for the given interval with the given states.
    ''' 
    ''' </summary>
    ''' <param name="intervalStart">The start of the interval.</param>
    ''' <param name="intervalEnd">The end of the interval.</param>
    ''' <param name="states">The list of states that filters the absences to find. 
    ''' Null or empty for all states.</param>
    ''' <param name="types">The list of types that filters the absences to find. 
    ''' Null or empty for all types.</param>
    ''' <param name="employmentIds">The unique identifiers of the employments for which absences should be found.</param>
    Function GetAbsences(ByVal employmentIds As IEnumerable(Of Guid),
                         ByVal intervalStart As Date, ByVal intervalEnd As Date,
                         Optional ByVal states As IEnumerable(Of FehlzeitenStatus) = Nothing,
                         Optional ByVal types As IEnumerable(Of FehlgrundTyp) = Nothing) As IEnumerable(Of Absence)
#End Region

End Interface
End Namespace
