' Loads terminal rows as Terminal models and keeps added, changed and deleted terminals in memory
' until SaveChanges writes them into a context the caller supplies. Reads open their own
' short-lived context from the factory. Writes only modify the passed context and never commit it,
' so the caller saves that context and then calls ClearChanges. Deletion is soft: rows get Storno
' set, and GetAllNotDeleted filters those rows out. Membership in the pending sets depends on how
' Terminal defines equality.
Imports ExtensionMethods
Imports Extensions
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Organization

Namespace Organization
  Public Class TerminalsRepository
    Implements ITerminalsRepository

#Region " Properties - Fields "
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Terminals edited after loading; MarkAsChanged keeps new terminals out of this set, and
    ''' Delete takes deleted ones out of it.
    ''' </summary>
    Private _changed As New HashSet(Of Terminal)
    ''' <summary>
    ''' Only ids are kept, because SaveDeleted loads the rows by key; a terminal that is added and
    ''' then deleted before saving never reaches this set.
    ''' </summary>
    Private _deleted As New HashSet(Of Guid)
    Private _new As New HashSet(Of Terminal)
#End Region


#Region " Constructor "
    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

      _contextFactory = contextFactory
    End Sub
#End Region


#Region " Methods "
    Public Sub Add(terminal As Terminal) Implements ITerminalsRepository.Add
      If terminal Is Nothing Then Return

      _new.Add(terminal)
    End Sub


    Public Sub Delete(terminal As Terminal) Implements ITerminalsRepository.Delete
      If terminal Is Nothing Then Return
      If _deleted.Contains(terminal.Id) Then Return

      ' A terminal that was never saved is just dropped from the pending inserts, so no row is
      ' inserted only to be marked Storno right away.
      If _new.Contains(terminal) Then
        _new.Remove(terminal)
      Else
        _deleted.Add(terminal.Id)
      End If

      ' Removing the terminal from the changed set stops SaveChanged from writing fields to a row
      ' that is also being soft-deleted.
      _changed.Remove(terminal)
    End Sub


    Public Sub MarkAsChanged(terminal As Terminal) Implements ITerminalsRepository.MarkAsChanged
      If terminal Is Nothing Then Return
      ' New terminals are inserted with their current values anyway, so tracking them as changed
      ' would only cause a redundant update.
      If _new.Contains(terminal) Then Return

      _changed.Add(terminal)
    End Sub


    Public Function GetAllNotDeleted() As IList(Of Terminal) Implements ITerminalsRepository.GetAllNotDeleted
      Return GetTerminals(Function(x) Not x.Storno)
    End Function
#End Region


#Region " Classic Query "
    ''' <summary>
    ''' The context is disposed when the Using block ends, which is safe because the inner overload
    ''' materializes the results with ToList before returning.
    ''' </summary>
    Private Function GetTerminals(query As Linq.Expressions.Expression(Of Func(Of FST_Terminals, Boolean))) As List(Of Terminal)
      Using context = _contextFactory.Invoke
        Return GetTerminals(context, query)
      End Using
    End Function


    ''' <summary>
    ''' The projection runs inside the query, so Username comes from the related FST_Benutzer row,
    ''' and the raw Status value is cast to TerminalStatuswerte.
    ''' </summary>
    Private Shared Function GetTerminals(context As Entities, query As Linq.Expressions.Expression(Of Func(Of FST_Terminals, Boolean))) As List(Of Terminal)
      Return context.FST_TerminalsSet.
             Where(query).
             Select(Function(terminal) New Terminal With {
               .AuthorizationCode = terminal.Autorisierungscode,
               .Id = terminal.TerminalUID,
               .Name = terminal.TerminalName,
               .Number = terminal.TerminalNr,
               .Shortname = terminal.Kürzel,
               .SortId = terminal.SortId,
               .State = CType(terminal.Status, TerminalStatuswerte),
               .UserId = terminal.BenutzerUID,
               .Username = terminal.FST_Benutzer.Anmeldename,
               .ValidFrom = terminal.AktivAb,
               .ValidUntil = terminal.AktivBis
             }).
             ToList
    End Function
#End Region


#Region " SaveChanges "
    Public Sub ClearChanges() Implements ITerminalsRepository.ClearChanges
      _changed.Clear()
      _deleted.Clear()
      _new.Clear()
    End Sub


    ''' <summary>
    ''' Runs updates, then soft deletes, then inserts. If ClearChanges is not called after the
    ''' caller commits, a later call would apply the same changes again.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changed.Count > 0 Then SaveChanged(context, _changed)
      If _deleted.Count > 0 Then SaveDeleted(context, _deleted)
      If _new.Count > 0 Then SaveNew(context, _new)
    End Sub

    Private Shared Sub SaveChanged(context As Entities, terminals As IEnumerable(Of Terminal))
      ' The ids sequence is lazy; Contains on it inside the Where is translated into a key list in
      ' the query.
      Dim ids = terminals.Select(Function(x) x.Id)
      Dim results = context.FST_TerminalsSet.
                            Where(Function(x) ids.Contains(x.TerminalUID)).
                            ToDictionary(Function(x) x.TerminalUID, Function(x) x)
      Dim result As FST_Terminals = Nothing

      For Each terminal In terminals
        ' A terminal with no matching row is skipped. Username is not written back, only the
        ' UserId key.
        If results.TryGetValue(terminal.Id, result) Then
          result.AktivAb = terminal.ValidFrom
          result.AktivBis = terminal.ValidUntil
          result.Autorisierungscode = terminal.AuthorizationCode
          result.BenutzerUID = terminal.UserId
          result.Kürzel = terminal.Shortname
          result.SortId = terminal.SortId
          result.Status = terminal.State
          result.TerminalName = terminal.Name
          result.TerminalNr = terminal.Number
        End If
      Next
    End Sub


    ''' <summary>
    ''' Rows are kept and only flagged with Storno, which is why GetAllNotDeleted still has to
    ''' filter them out.
    ''' </summary>
    Private Shared Sub SaveDeleted(context As Entities, terminals As IEnumerable(Of Guid))
      For Each terminal In context.FST_TerminalsSet.Where(Function(x) terminals.Contains(x.TerminalUID)).ToList
        terminal.Storno = True
      Next
    End Sub


    Private Shared Sub SaveNew(context As Entities, terminals As IEnumerable(Of Terminal))
      Dim newTerminals = terminals.Select(Function(terminal) New FST_Terminals With {
                                                               .AktivAb = terminal.ValidFrom,
                                                               .AktivBis = terminal.ValidUntil,
                                                               .Autorisierungscode = terminal.AuthorizationCode,
                                                               .BenutzerUID = terminal.UserId,
                                                               .Kürzel = terminal.Shortname,
                                                               .SortId = terminal.SortId,
                                                               .Status = terminal.State,
                                                               .TerminalName = terminal.Name,
                                                               .TerminalNr = terminal.Number,
                                                               .TerminalUID = terminal.Id
                                                             })
      ' AddRange enumerates the lazy projection and only adds the new entities to the context;
      ' they are inserted when the caller saves it.
      context.FST_TerminalsSet.AddRange(newTerminals)
    End Sub
#End Region

  End Class
End Namespace
