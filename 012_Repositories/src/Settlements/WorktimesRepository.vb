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


#Enable Warning BC42105 ' Funktion gibt nicht auf allen Pfaden einen Wert zurück
#Enable Warning BC42106 ' Die Funktion des Inlinesubs wird nie zugewiesen
End Class
End Namespace
