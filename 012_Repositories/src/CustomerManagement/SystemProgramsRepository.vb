' Keeps an in-memory change list of system-program assignments and applies it to the database
' later. Add, Delete, DeleteRange and MarkAsChanged only record pending new, deleted and changed
' items in three sets. GetSystemPrograms merges those pending items over the stored rows, so
' callers see their unsaved edits. SaveChanges writes the pending sets through a context from the
' factory, commits, and then empties the sets.
Imports Lorvator
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Class SystemProgramsRepository
        Implements ISystemProgramsRepository

        ''' <summary>
        ''' Called for each read and each save, so every operation gets a new context that is
        ''' disposed at the end.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Membership in this set and in the new set uses SystemProgram's own equality. The deleted
        ''' set holds only AssignmentUID values.
        ''' </summary>
        Private _changedPrograms As New HashSet(Of SystemProgram)
        Private _deletedPrograms As New HashSet(Of Guid)
        Private _newPrograms As New HashSet(Of SystemProgram)

        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            Me._contextFactory = contextFactory
        End Sub

        Public Sub Add(program As SystemProgram) Implements ISystemProgramsRepository.Add

            If program Is Nothing Then Return
            ' HashSet.Add also ignores duplicates, so adding the same program twice queues it
            ' once.
            If _newPrograms.Contains(program) Then Return

            _newPrograms.Add(program)
        End Sub

        Public Sub Delete(program As SystemProgram) Implements ISystemProgramsRepository.Delete

            If program Is Nothing Then Return

            ' A program that was added but never saved is simply dropped from the pending new set.
            ' Any other program has its AssignmentUID queued for removal from the store.
            If _newPrograms.Contains(program) Then
                _newPrograms.Remove(program)
            Else
                _deletedPrograms.Add(program.AssignmentUID)
            End If

            ' Dropping the program from the changed set keeps a deleted item from being updated or
            ' shown as changed.
            _changedPrograms.Remove(program)
        End Sub

        Public Sub DeleteRange(programs As IEnumerable(Of SystemProgram)) Implements ISystemProgramsRepository.DeleteRange

            If programs Is Nothing Then Return

            For Each program In programs
                Me.Delete(program)
            Next
        End Sub

        Public Sub MarkAsChanged(program As SystemProgram) Implements ISystemProgramsRepository.MarkAsChanged

            If program Is Nothing Then Return
            If _changedPrograms.Contains(program) Then Return

            _changedPrograms.Add(program)
        End Sub

        Public Function GetSystemPrograms(systemIds As IEnumerable(Of Guid)) As IEnumerable(Of SystemProgram) Implements ISystemProgramsRepository.GetSystemPrograms

            If systemIds Is Nothing Then
                ' A null filter gives an empty result, not an exception.
                Return New SystemProgram() {}
            End If

            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                ' Stored rows with these IDs are left out, so the in-memory copy of a changed
                ' program replaces its stored version and deleted ones disappear.
                Dim changedAndDeletedProgramIds = (From x In _changedPrograms Select x.AssignmentUID).Union(_deletedPrograms)
                Dim programs = Me.GetSystemPrograms(context) _
                                 .Where(Function(x) systemIds.Contains(x.SystemUID) AndAlso Not changedAndDeletedProgramIds.Contains(x.AssignmentUID)) _
                                 .ToList()
                ' Example: system S has stored A and B, B is marked changed, A is deleted and C is
                ' new. The result is the in-memory B and C. Union prevents a program that is both
                ' new and changed from appearing twice.
                programs.AddRange((From x In _changedPrograms.Union(_newPrograms) Where Not _deletedPrograms.Contains(x.AssignmentUID) AndAlso systemIds.Contains(x.SystemUID)))

                Return programs
            End Using
        End Function

        Private Function GetSystemPrograms(context As Entities) As IQueryable(Of SystemProgram)
            Return From x In context.SystemProgrammeSet
                   Join y In context.BasisartikelSet On x.BasisartikelUID Equals y.BasisArtikelUID
                   Let state = x.Statuswerte
                   Select New SystemProgram With {
                       .ArticleName = y.Bezeichnung,
                       .ArticleUID = x.BasisartikelUID,
                       .AssignmentUID = x.ZuweisungUID,
                       .Note = x.Notiz,
                       .StateColor = If(state Is Nothing, -1, state.Farbe),
                       .StateIcon = state.Symbole.SymbolKlein,
                       .StateName = state.Bezeichnung,
                       .StateShortname = state.Kürzel,
                       .StateUID = x.StatusUID,
                       .SystemUID = x.SystemUID,
                       .ValidFrom = x.GültigAb,
                       .ValidTo = x.GültigBis,
                       .Version = x.Version
                       }
        End Function

        Public Sub ClearChanges() Implements ISystemProgramsRepository.ClearChanges

            _changedPrograms.Clear()
            _deletedPrograms.Clear()
            _newPrograms.Clear()
        End Sub

        Public Sub SaveChanges() Implements ISystemProgramsRepository.SaveChanges

            Using context = _contextFactory.Invoke()
                ' The connection is opened here explicitly, so the writes below all run on one
                ' open connection.
                context.Database.Connection.Open()

                Me.SaveChanges(context)
                context.SaveChanges()

                ' Clearing happens only after context.SaveChanges returns. If the commit throws,
                ' the pending sets stay intact for another attempt.
                Me.ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Callers can use this overload to stage pending work into their own context. It neither
        ''' commits nor clears the sets, so ClearChanges has to follow a successful commit.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)

            If _changedPrograms.Count > 0 Then Me.SaveChangedPrograms(context)
            If _deletedPrograms.Count > 0 Then Me.SaveDeletedPrograms(context)
            If _newPrograms.Count > 0 Then Me.SaveNewPrograms(context)
        End Sub

        Private Sub SaveChangedPrograms(context As Entities)

            Dim changedProgramIds = (From x In _changedPrograms Select x.AssignmentUID)
            Dim existingPrograms = (From x In context.SystemProgrammeSet
                                    Where changedProgramIds.Contains(x.ZuweisungUID)).
                                    ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)

            Dim existingProgram As SystemProgramme = Nothing
            For Each program In _changedPrograms
                ' A changed program with no stored row is skipped silently. Programs that are
                ' still pending as new are inserted later by SaveNewPrograms.
                If existingPrograms.TryGetValue(program.AssignmentUID, existingProgram) Then
                    existingProgram.BasisartikelUID = program.ArticleUID
                    existingProgram.GültigAb = program.ValidFrom
                    existingProgram.GültigBis = program.ValidTo
                    existingProgram.Notiz = program.Note
                    existingProgram.StatusUID = program.StateUID
                    existingProgram.SystemUID = program.SystemUID
                    existingProgram.Version = program.Version
                    existingProgram.ZuweisungUID = program.AssignmentUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedPrograms(context As Entities)

            ' IDs without a stored row are ignored. Only the rows that are found are removed.
            Dim deletedPrograms = (From x In context.SystemProgrammeSet
                                   Where _deletedPrograms.Contains(x.ZuweisungUID)).
                                   ToList()

            context.SystemProgrammeSet.RemoveRange(deletedPrograms)
        End Sub

        Private Sub SaveNewPrograms(context As Entities)

            Dim newPrograms = From x In _newPrograms
                              Select New SystemProgramme With {
                                  .BasisartikelUID = x.ArticleUID,
                                  .GültigAb = x.ValidFrom,
                                  .GültigBis = x.ValidTo,
                                  .Notiz = x.Note,
                                  .StatusUID = x.StateUID,
                                  .SystemUID = x.SystemUID,
                                  .Version = x.Version,
                                  .ZuweisungUID = x.AssignmentUID
                                  }

            ' AddRange enumerates the deferred projection, creating one new entity for each
            ' pending program.
            context.SystemProgrammeSet.AddRange(newPrograms)
        End Sub
    End Class
End Namespace
