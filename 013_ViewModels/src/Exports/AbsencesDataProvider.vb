' Turns the absences returned by GetExportAbsences into export rows, one list of strings per
' non-null absence. An AbsenceValueFetcher picks the values that the Export definition asks for,
' and progress is reported after every item.
Imports GLExports

Namespace Exports
    Partial Public Class AbsencesDataProvider
        Implements IDataProvider

        Dim _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

        Public Property StartDate As Date
        Public Property EndDate As Date

        Public Sub New(
            contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities),
            startDate As Date,
            endDate As Date
        )
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory
            Me.StartDate = startDate
            Me.EndDate = endDate
        End Sub

        Public Function GetExportData(definition As Export, progressListener As Exporters.ProgressListener) As List(Of List(Of String)) Implements IDataProvider.GetExportData
            Dim exportAbsences As List(Of Absences.Absence) = GetExportAbsences()

            Dim data As New List(Of List(Of String))
            Dim labor As Absences.AbsenceValueFetcher = New Absences.AbsenceValueFetcher()
            Dim count As Integer = 0
            Dim total As Integer = exportAbsences.Count
            For Each absence In exportAbsences
                ' Null entries are skipped but still counted. With three absences, one of them
                ' Nothing, the result holds two rows while the listener sees 1/3, 2/3 and 3/3.
                If absence IsNot Nothing Then data.Add(labor.GetValues(definition, absence))
                count += 1
                ' The listener is optional, and when it is Nothing no progress is reported.
                progressListener?.Invoke(Exporters.ExportSteps.CreatingExportData, count, total)
            Next
            Return data
        End Function

    End Class
End Namespace
