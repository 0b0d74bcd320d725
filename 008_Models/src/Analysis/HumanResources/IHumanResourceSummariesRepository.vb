Namespace Analysis.HumanResources
    ''' <summary>
    ''' Month is the only member. Being first and without an explicit value, it equals 0.
    ''' </summary>
    Public Enum HumanResourceSummaryIntervalTyp
        ''' <summary>
        ''' Zeiträume werden als Monate indiziert
        ''' </summary>
        Month
    End Enum


    ''' <summary>
    ''' Returns one set of summaries per period of intervalTyp. With Month, 1 January to 31 March
    ''' spans three monthly periods. Business and department UIDs narrow the selection.
    ''' </summary>
    Public Interface IHumanResourceSummariesRepository
        ''' <summary>
        ''' Gibt Zusammenfassungen nach dem Startdatum, der Selektionsmerkmale und bei Bedarf nur innerhalb der angegebenen Ebenen zurück.
        ''' Die Zusammenfassungen werden pro Zeitraum zurückgegeben.
        ''' </summary>
        ''' <param name="intervalStart">Beginn des Ermittlungszeitraums</param>
        ''' <param name="intervalEnd">Ende des Ermittlungszeitraums</param>
        ''' <param name="businessIds">Selektionsmerkmal: Betriebsstätten</param>
        ''' <param name="departmentIds">Selektionsmerkmal: Abteilungen</param>
        ''' <param name="intervalTyp">Legt den Typ der Zeitspanne fest, die zusammengefasst werden soll.</param>
        Function GetSummaries(ByVal intervalStart As DateTime,
                              ByVal intervalEnd As DateTime,
                              ByVal businessIds As IEnumerable(Of Guid),
                              ByVal departmentIds As IEnumerable(Of Guid),
                              ByVal intervalTyp As HumanResourceSummaryIntervalTyp) As IList(Of HumanResourceSummary)
    End Interface
End Namespace
