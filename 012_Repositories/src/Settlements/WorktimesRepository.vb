Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports Models.Settlements
Imports StringMethods

Namespace Settlements
Partial Public Class WorktimesRepository
  Implements IWorktimesRepository

  Private _contextFactory As Func(Of Entities)

#Disable Warning BC42105 ' Funktion gibt nicht auf allen Pfaden einen Wert zurück
#Disable Warning BC42106 ' Die Funktion des Inlinesubs wird nie zugewiesen
  ''' <summary>
  ''' A missing factory is rejected here rather than failing on the first query.
  ''' </summary>
  Sub New(contextFactory As Func(Of Entities))
    If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
    _contextFactory = contextFactory
  End Sub


  ''' <summary>
  ''' The time row with the given id, its business taken from its workplace; Nothing for an unknown id.
  ''' </summary>
  Public Function GetWorktime(ByVal id As Guid) As Worktime Implements IWorktimesRepository.GetWorktime
    Using context = _contextFactory.Invoke()
      Return (From time In context.ADR_ZeitenSet
              Where time.ZeitUID = id
              Select New Worktime With {
                .Id = time.ZeitUID,
                .BusinessId = If(time.FST_Arbeitsplätze Is Nothing, Guid.Empty, time.FST_Arbeitsplätze.BetriebUID),
                .ChangedAt = time.Geändert,
                .EmploymentId = time.BeschäftigungUID,
                .From = time.Buchungsdatum,
                .Break = time.Pausendauer,
                .BreakSource = CType(time.PausenBerücksichtigung, HumanResourcesEnums.EPausenberücksichtigung),
                .ProvisionPercent = time.Provision,
                .Sales = time.Einsatzumsatz,
                .State = CType(time.Status, HumanResourcesEnums.ZeitenStatusEinsatz),
                .UpfrontMoney = time.Abschlag,
                .WorkedHours = time.GerundetStd,
                .WorkStart = If(time.GerundetVon, time.ErfasstVon),
                .WorkEnd = If(time.GerundetBis, If(time.ErfasstBis, time.ErfasstVon))}).FirstOrDefault()
    End Using
  End Function

#Enable Warning BC42105 ' Funktion gibt nicht auf allen Pfaden einen Wert zurück
#Enable Warning BC42106 ' Die Funktion des Inlinesubs wird nie zugewiesen
End Class
End Namespace
