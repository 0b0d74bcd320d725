Imports System.Runtime.CompilerServices
Imports Models.Settlements

Namespace Settlements
    ''' <summary>
    ''' Builds the settlement row of a loaded employment.
    ''' </summary>
    Public Module EmploymentExtensions

        ''' <summary>
        ''' The employment's settlement in the batch, built as the batch processor builds a new one,
        ''' with the number of the employment's results as its applied models.
        ''' </summary>
        <Extension>
        Public Function GetSettlement(employment As Employment, batch As Batch, results As IEnumerable(Of ModelResult)) As Settlement
            Dim settlement As Settlement = BatchProcessor.GetNewSettlement(batch, employment)
            settlement.AppliedModels = results.Count(Function(r) r.EmploymentId = employment.Id)
            Return settlement
        End Function

    End Module
End Namespace
