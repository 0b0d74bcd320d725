' Loads the threshold rows of the given businesses from FST_ZielschwellenSet and turns each row
' into a Threshold model. Each call opens its own context from the factory and disposes it before
' returning. The seven numbered threshold columns become two parallel seven-element arrays, one
' for values and one for colors.
Imports Models.Analysis
Imports Repositories.DataTransferObjects
Imports System.Data.Entity
Imports ViewModels.Analysis
Imports Lorvator.DataModels.HumanResources
Imports Repositories.HumanResourcesTypeAliases
Imports ViewModels.Rules

Namespace Analysis

''' <summary>
''' HumanResources.FST_Zielschwellen
''' </summary>
Public Class ThresholdsRepository : Implements IThresholdsRepository

    Private ReadOnly _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub


    ''' <summary>
    ''' An empty businesses sequence matches no rows, so the result is an empty list.
    ''' </summary>
    Function GetThresholds(businesses As IEnumerable(Of Guid)) As IList(Of Threshold) Implements IThresholdsRepository.GetThresholds
        Dim result = New List(Of Threshold)
        Using ctx = _contextFactory.Invoke()
            ctx.SetAsReadOnly()
            ' ToList runs the query while the context is still open inside the Using block.
            Dim entities As List(Of FST_Zielschwellen) =
                (From threshold In ctx.FST_ZielschwellenSet
                 Where businesses.Contains(threshold.BetriebUID)).ToList()
            For Each entity As FST_Zielschwellen In entities
                Dim city = New Threshold
                city.BusinessId = entity.BetriebUID
                city.Type = entity.Schwellentyp
                city.ValidFrom = entity.GültigAb
                ' The columns are stored in reverse, so Values(0) is Schwelle07 and Values(6) is
                ' Schwelle01.
                city.Values = New Double() {entity.Schwelle07_Wert,
                                            entity.Schwelle06_Wert,
                                            entity.Schwelle05_Wert,
                                            entity.Schwelle04_Wert,
                                            entity.Schwelle03_Wert,
                                            entity.Schwelle02_Wert,
                                            entity.Schwelle01_Wert}
                ' Colors uses the same reversed order, so Colors(i) is the color belonging to
                ' Values(i).
                city.Colors = New Integer() {entity.Schwelle07_Farbe,
                                             entity.Schwelle06_Farbe,
                                             entity.Schwelle05_Farbe,
                                             entity.Schwelle04_Farbe,
                                             entity.Schwelle03_Farbe,
                                             entity.Schwelle02_Farbe,
                                             entity.Schwelle01_Farbe}
                result.Add(city)
            Next
        End Using
        ' The list holds only values copied from the entities, so it stays usable after the
        ' context has been disposed.
        Return result
    End Function

End Class

End Namespace
