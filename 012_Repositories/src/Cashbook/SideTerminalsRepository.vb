Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Cashbook
Imports Models.Repositories

Namespace Cashbook
''' <summary>
''' Holds pending adds, changes and deletes in memory until SaveChanges writes them in one context.
''' </summary>
Public Class SideTerminalsRepository
    Implements ISideTerminalsRepository

#Region "Fields"
    Private _contextFactory As Func(Of Entities)
    Private _changedTerminals As New HashSet(Of SideTerminal)
    Private _deletedTerminals As New HashSet(Of Guid)
    Private _newTerminals As New HashSet(Of SideTerminal)
#End Region ' Fields

#Region "Constructor"
    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        Else
            _contextFactory = contextFactory
        End If
    End Sub
#End Region ' Constructor

#Region "Public Methods"
    ''' <summary>
    ''' Markiert den Eintrag als Hinzugefügt
    ''' </summary>
    Public Sub Add([terminal] As SideTerminal) Implements ISideTerminalsRepository.Add

        If terminal Is Nothing _
        OrElse _newTerminals.Contains(terminal) Then Return

        _newTerminals.Add(terminal)

    End Sub
    ''' <summary>
    ''' Markiert den Eintrag als Gelöscht. Wenn das Objekt nur hinzugefügt wurde,
    ''' wird versucht diesen Eintrag aus der Liste Hinzugefügter Objekte zu entfernen.
    ''' </summary>
    Public Sub Delete([terminal] As SideTerminal) Implements ISideTerminalsRepository.Delete

        If terminal Is Nothing Then Return

        ' A terminal that was never saved is only dropped, so no delete is sent for a row that
        ' does not exist.
        If _newTerminals.Contains(terminal) Then
            _newTerminals.Remove(terminal)
        Else
            _deletedTerminals.Add([terminal].SideTerminalUID)
        End If

        ' Pending changes are discarded so no update is written for a row that is being removed.
        _changedTerminals.Remove([terminal])

    End Sub
    ''' <summary>
    ''' Markiert das übergebene Objekt als Geändert
    ''' </summary>
    Public Sub MarkAsChanged([terminal] As SideTerminal) Implements ISideTerminalsRepository.MarkAsChanged

        If terminal Is Nothing _
        OrElse _changedTerminals.Contains([terminal]) Then Return

        _changedTerminals.Add([terminal])

    End Sub
    ''' <summary>
    ''' Gibt eine Liste von Nebenkassen zurück. Es werden Hinzugefügte, Verändert und alte
    ''' Objekte geladen. Das Resultat wird mit einem UNION kombiniert (Ohne Doppelte Einträge).
    ''' Die Suchparameter werden direkt in der Abfrage ausgeführt und das Resultat wird mit einem UNION kombiniert.
    ''' </summary>
    Public Function GetSideTerminals(query As IQuery(Of SideTerminal)) As IEnumerable(Of SideTerminal) Implements ISideTerminalsRepository.GetSideTerminals

        ' A null query yields an empty result, not every terminal.
        If query Is Nothing Then Return New SideTerminal() {}

        Using context = _contextFactory.Invoke

            context.SetAsReadOnly()

            ' Changed terminals are dropped from the stored rows and re-added from memory, so the
            ' query sees their pending values. Deleted ones are dropped entirely.
            Dim excludedUIDs = _changedTerminals.Select(Function(y) y.SideTerminalUID).Union(_deletedTerminals)

            'Lade alle Terminals die nicht Hinzugefügt, Verändert oder Gelöscht wurden
            Dim terminals = Me.GetSideTerminals(context).
                            Where(Function(x) Not excludedUIDs.Contains(x.SideTerminalUID)).
                            Where(query.AsExpression()).
                            ToList

            'Alle Hinzugefügten, Geänderten und den neuen Suchparametern entsprechenden Objekte
            Dim newTerminals = _changedTerminals.Union(_newTerminals).
                               Where(Function(x) Not _deletedTerminals.Contains(x.SideTerminalUID)).
                               AsQueryable.
                               Where(query.AsExpression())

            'UNION der Objekte
            terminals.AddRange(newTerminals)

            Return terminals

        End Using

    End Function

    ''' <summary>
    ''' Abfrage für eine Liste von Nebenkassen ohne Suchparameter.
    ''' </summary>
    Private Function GetSideTerminals(context As Entities) As IQueryable(Of SideTerminal)

        ' A missing Wechselgeld is read as 0.
        Return From x In context.NebenkassenSet
               Select New SideTerminal With {
                    .ChangeMoney = If(x.Wechselgeld, 0D),
                    .IsActive = x.Aktiv,
                    .IsDeleted = x.Storniert,
                    .MoneyAccountUID = x.GeldkontoUID,
                    .Name = x.Bezeichnung,
                    .SideTerminalUID = x.NebenkasseUID
                }

    End Function

    ''' <summary>
    ''' Löscht alle Änderungen
    ''' </summary>
    Public Sub ClearChanges() Implements ISideTerminalsRepository.ClearChanges

        _changedTerminals.Clear()
        _deletedTerminals.Clear()
        _newTerminals.Clear()

    End Sub
    ''' <summary>
    ''' Speichert alle Änderungen
    ''' </summary>
    Public Sub SaveChanges() Implements ISideTerminalsRepository.SaveChanges

        ' With nothing pending, no context is created.
        If _changedTerminals.Count = 0 AndAlso
           _deletedTerminals.Count = 0 AndAlso
           _newTerminals.Count = 0 Then Return

        Using context = _contextFactory.Invoke

            ' Opening the connection here keeps it open for the reads in SaveChanges(context) and
            ' for the final write.
            context.Database.Connection.Open()

            Me.SaveChanges(context)

            context.SaveChanges()

            ' Runs only after the write succeeded. If SaveChanges throws, the pending changes
            ' stay, so the save can be retried.
            Me.ClearChanges()

        End Using

    End Sub
    ''' <summary>
    ''' Speichert alle Änderungen
    ''' </summary>
    Public Sub SaveChanges(context As Entities)

        ' Does not call context.SaveChanges or clear pending changes; the caller must do both.
        If _changedTerminals.Count > 0 Then
            Me.SaveChangedTerminals(context)
        End If

        If _deletedTerminals.Count > 0 Then
            Me.SaveDeletedTerminals(context)
        End If

        If _newTerminals.Count > 0 Then
            Me.SaveNewTerminals(context)
        End If

    End Sub
#End Region ' Public Methods

#Region "Private Methods"
    ''' <summary>
    ''' Alle geänderten Objekte
    ''' </summary>
    Private Sub SaveChangedTerminals(context As Entities)

        Dim changedUIDs = _changedTerminals.Select(Function(x) x.SideTerminalUID)

        'Es dürfen nur die vom Repository geladenen Entities verändert werden,
        'ansonsten erhält man bei EF6 sonst manchmal einen Fehler "AcceptChanges".
        Dim terminalEntities As Dictionary(Of Guid, Lorvator.DataModels.HumanResources.Nebenkassen) = _
            context.NebenkassenSet.
            Where(Function(x) changedUIDs.Contains(x.NebenkasseUID)).
            ToDictionary(Function(x) x.NebenkasseUID, Function(x) x)

        Dim entity As Lorvator.DataModels.HumanResources.Nebenkassen = Nothing

        For Each terminal In _changedTerminals

            ' Terminals with no stored row are skipped. A terminal that is new and changed is
            ' therefore inserted with its current values and not updated.
            If terminalEntities.TryGetValue(terminal.SideTerminalUID, entity) Then

                entity.Aktiv = terminal.IsActive
                entity.Bezeichnung = terminal.Name
                entity.GeldkontoUID = terminal.MoneyAccountUID
                entity.Storniert = terminal.IsDeleted
                entity.Wechselgeld = terminal.ChangeMoney

            End If

        Next

    End Sub

    ''' <summary>
    ''' Alle gelöschten Objekte
    ''' </summary>
    Private Sub SaveDeletedTerminals(context As Entities)
        ' Rows are loaded first so that each becomes a delete when the context is saved.
        context.NebenkassenSet.RemoveRange(context.NebenkassenSet.Where(Function(x) _deletedTerminals.
                                                                    Contains(x.NebenkasseUID)).ToList)
    End Sub

    ''' <summary>
    ''' Alle neuen Objekte
    ''' </summary>
    Private Sub SaveNewTerminals(context As Entities)
        Dim newEntities = _newTerminals.Select(Function(x) New Lorvator.DataModels.HumanResources.Nebenkassen With {
                            .Aktiv = x.IsActive,
                            .Bezeichnung = x.Name,
                            .GeldkontoUID = x.MoneyAccountUID,
                            .NebenkasseUID = x.SideTerminalUID,
                            .Storniert = x.IsDeleted,
                            .Wechselgeld = x.ChangeMoney}
                          )

        context.NebenkassenSet.AddRange(newEntities)

    End Sub
#End Region ' Private Methods

End Class
End Namespace
