' Queues warning types that are added or edited in memory and writes them to the MahnartenSet
' table when asked. Add and MarkAsChanged fill two pending lists. GetAll lays those lists over the
' stored rows. SaveChanges turns them into updates and inserts inside one new context and then
' empties both lists. Each call creates its own context from the factory and disposes it before
' returning.
Imports ExtensionMethods
Imports Lorvator.DataModels.Extensions
Imports Models.CustomerManagement

Namespace CustomerManagement.DataAccess
    Public Class WarningTypesRepository
        Implements IWarningTypesRepository

        ''' <summary>
        ''' Invoked once for each read or save, so no context lasts beyond a single method call.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        Private _changedTypes As New List(Of Models.CustomerManagement.WarningType)
        Private _newTypes As New List(Of Models.CustomerManagement.WarningType)


#Region "Create"

        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))

            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory

        End Sub

#End Region

#Region "Methods"


        Public Sub Add(warningType As WarningType) Implements IWarningTypesRepository.Add

            ' Null, and items the list already Contains, are ignored, so queuing the same object
            ' twice inserts it only once.
            If warningType IsNot Nothing AndAlso Not _newTypes.Contains(warningType) Then
                _newTypes.Add(warningType)
            End If

        End Sub


        Public Sub MarkAsChanged(warningType As WarningType) Implements IWarningTypesRepository.MarkAsChanged

            If warningType IsNot Nothing AndAlso Not _changedTypes.Contains(warningType) Then
                _changedTypes.Add(warningType)
            End If

        End Sub


        Public Function GetAll() As IEnumerable(Of WarningType) Implements IWarningTypesRepository.GetAll

            Using entities = _contextFactory.Invoke()
                entities.SetAsReadOnly()

                ' Stored rows whose UID is in this set are dropped, so the edited copy in memory
                ' takes their place instead of appearing twice.
                Dim changedIds = From x In _changedTypes
                                 Select x.WarningTypeUID

                ' ToList loads the rows before the context is disposed. Union also collapses an
                ' item that is queued as both new and changed into one entry.
                Dim unchangedDbEntries = (From x In entities.MahnartenSet
                                          Where Not changedIds.Contains(x.MahnartUID)
                                          Select New WarningType With {.FootText = x.FussText,
                                                                       .Id = x.Id,
                                                                       .Text = x.Text,
                                                                       .Text2 = x.Text2,
                                                                       .Title = x.Titel,
                                                                       .WarningTypeUID = x.MahnartUID}).ToList().
                                                Union(_newTypes).
                                                Union(_changedTypes)

                Return unchangedDbEntries.OrderBy(Function(x) x.Id)
            End Using

        End Function


        Public Sub SaveChanges() Implements IWarningTypesRepository.SaveChanges

            If _changedTypes.Count = 0 AndAlso
                _newTypes.Count = 0 Then

                Exit Sub
            End If

            Using entities = _contextFactory.Invoke()
                ' Opening the connection explicitly keeps it open for the row load in
                ' SaveChangedTypes and for the commit that follows.
                entities.Database.Connection.Open()
                SaveChangedTypes(entities)
                SaveNewTypes(entities)
                ' All updates and inserts are committed together. The lists are cleared only if
                ' this call returns, so a failed save leaves them queued.
                entities.SaveChanges()

                _changedTypes.Clear()
                _newTypes.Clear()
            End Using

        End Sub


        Private Sub SaveChangedTypes(context As Lorvator.DataModels.HumanResources.Entities)

            ' Items that are also new have no stored row yet. For example, with changed {A, B} and
            ' new {B}, only A's row is loaded, the loop finds nothing for B, and SaveNewTypes
            ' inserts B with its current values.
            Dim changedIds = From x In _changedTypes.Except(_newTypes)
                             Select x.WarningTypeUID
            Dim entities = (From x In context.MahnartenSet
                            Where changedIds.Contains(x.MahnartUID)).ToList()

            For Each warningType In _changedTypes
                Dim entity = (From x In entities
                              Where x.MahnartUID = warningType.WarningTypeUID).FirstOrDefault()

                ' This also skips changed items whose row is no longer in the table.
                If entity Is Nothing Then Continue For

                entity.FussText = warningType.FootText
                entity.Id = warningType.Id
                entity.Text = warningType.Text
                entity.Text2 = warningType.Text2
                entity.Titel = warningType.Title
            Next

        End Sub


        Private Sub SaveNewTypes(context As Lorvator.DataModels.HumanResources.Entities)

            ' The projection is deferred, and AddRange enumerates it, creating one entity per
            ' queued item with the UID the caller chose.
            Dim newEntites = From x In _newTypes
                             Select New Lorvator.DataModels.HumanResources.Mahnarten With
                                    {.FussText = x.FootText,
                                     .Id = x.Id,
                                     .MahnartUID = x.WarningTypeUID,
                                     .Text = x.Text,
                                     .Text2 = x.Text2,
                                     .Titel = x.Title}
            context.MahnartenSet.AddRange(newEntites)

        End Sub


#End Region

    End Class

End Namespace
