' Keeps pending additions, edits and deletions of denominations in memory and overlays them on
' stored rows whenever denominations are queried. A query opens a fresh read-only context, skips
' stored rows that have a pending edit or deletion, and appends pending edited and new items that
' match the same predicate. Saving stages edits, then deletions, then inserts on one context,
' commits them and clears the pending sets. The three pending sets persist across calls, and
' nothing is written until a SaveChanges overload runs.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Cashbook
Imports Models.Repositories

Namespace Cashbook
    Public Class DenominationsRepository
        Implements IDenominationsRepository

        Public Sub New(ByVal contextFactory As Func(Of Entities))
            If (contextFactory Is Nothing) Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Invoked once per query and once per save; each context lives only inside that call's
        ''' Using block.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Membership is decided by the Denomination type's own equality, so adding the same object
        ''' twice has no effect.
        ''' </summary>
        Private _changedDenominations As New HashSet(Of Denomination)
        ''' <summary>
        ''' Deletions are held by DenominationUID alone, which lets both the query filter and the
        ''' database delete match them by id.
        ''' </summary>
        Private _deletedDenominations As New HashSet(Of Guid)
        Private _newDenominations As New HashSet(Of Denomination)

        Public Sub Add(ByVal denomination As Denomination) Implements IDenominationsRepository.Add
            If (denomination IsNot Nothing) AndAlso Not _newDenominations.Contains(denomination) Then _newDenominations.Add(denomination)
        End Sub

        Public Sub Delete(ByVal denomination As Denomination) Implements IDenominationsRepository.Delete
            If (denomination Is Nothing) Then Exit Sub
            ' Deleting an unsaved item only cancels its insert, so no delete is issued for a row
            ' that was never stored; in both cases any pending edit for it is discarded.
            If _newDenominations.Contains(denomination) Then _newDenominations.Remove(denomination) Else _deletedDenominations.Add(denomination.DenominationUID)
            _changedDenominations.Remove(denomination)
        End Sub

        Public Sub MarkAsChanged(ByVal denomination As Denomination) Implements IDenominationsRepository.MarkAsChanged
            If (denomination IsNot Nothing) AndAlso Not _changedDenominations.Contains(denomination) Then _changedDenominations.Add(denomination)
        End Sub

        Public Function GetDenominations(ByVal query As Models.Repositories.IQuery(Of Denomination)) As System.Collections.Generic.IEnumerable(Of Denomination) Implements IDenominationsRepository.GetDenominations
            ' A null query yields an empty array instead of every row.
            If (query Is Nothing) Then Return New Denomination() {}
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                Dim predicate = query.AsExpression()
                ' Example: if A is pending edit and B's id is pending deletion, stored rows A and
                ' B are both skipped, so A appears once in its edited form and B not at all.
                Dim excludedIDs = _changedDenominations.Select(Function(x) x.DenominationUID).Union(_deletedDenominations)
                Dim oldDenominations = GetDenominations(context)

                ' ToList runs the filtered query while the context is still open.
                Dim changedDenominations = oldDenominations.Where(Function(x) Not excludedIDs.Contains(x.DenominationUID)).Where(predicate).ToList
                ' Union yields an item only once even if it is both new and edited; AsQueryable
                ' lets the same predicate expression run over the in-memory objects.
                Dim newDenominations = _changedDenominations.Union(_newDenominations).Where(Function(x) Not _deletedDenominations.Contains(x.DenominationUID)).AsQueryable.Where(predicate)
                changedDenominations.AddRange(newDenominations)

                Return changedDenominations
            End Using
        End Function


        ''' <summary>
        ''' Inner joins drop denomination rows that have no matching side terminal; the employee
        ''' nickname is looked up only when an employment id is present.
        ''' </summary>
        Public Function GetDenominations(ByVal context As Entities) As IQueryable(Of Models.Cashbook.Denomination)
            Dim employments = context.ADR_BeschäftigungenSet
            Dim employees = context.ADRSet
            Dim employmentsWithNickname = employments.
                Join(employees, Function(x) x.MitarbeiterUID, Function(y) y.MitarbeiterUID, Function(x, y) New With {x.BeschäftigungUID, y.Rufname})

            Dim denominations = context.TagesstückelungenSet
            Dim sideTerminals = context.NebenkassenSet

            Dim denominationsWithSideTerminal = denominations.
                Join(sideTerminals, Function(x) x.NebenkasseUID, Function(y) y.NebenkasseUID, Function(x, y) New With {x, y, .employee = If(x.BeschäftigungUID Is Nothing, Nothing, employmentsWithNickname.FirstOrDefault(Function(e) e.BeschäftigungUID = x.BeschäftigungUID.Value))})

            Return denominationsWithSideTerminal.Select(Function(x) New Denomination With {
                .Day = x.x.Datum,
                .DenominationUID = x.x.StückelungUID,
                .EmployeeNickname = x.employee.Rufname,
                .EmploymentUID = x.x.BeschäftigungUID,
                .MoneyAccountUID = x.y.GeldkontoUID,
                .SideTerminalUID = x.x.NebenkasseUID,
                .SideTerminalChange = If(x.y.Wechselgeld, 0D),
                .SideTerminalName = x.y.Bezeichnung
                    })
        End Function

        Public Sub ClearChanges() Implements IDenominationsRepository.ClearChanges
            _changedDenominations.Clear()
            _deletedDenominations.Clear()
            _newDenominations.Clear()
        End Sub

        Public Sub SaveChanges() Implements IDenominationsRepository.SaveChanges
            ' Exits before creating a context when nothing is pending.
            If _changedDenominations.Count = 0 AndAlso _deletedDenominations.Count = 0 AndAlso _newDenominations.Count = 0 Then Exit Sub
            Using context = _contextFactory.Invoke()
                ' Opening the connection explicitly keeps a single connection in use for all
                ' staging and the commit.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Pending sets are cleared only after the commit returns, so a failed save leaves
                ' them intact for a retry.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages changes on the caller's context but neither commits nor clears them; the caller
        ''' must do both, as the parameterless SaveChanges does.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedDenominations.Count > 0 Then SaveChangedDenominations(context)
            If _deletedDenominations.Count > 0 Then SaveDeletedDenominations(context)
            If _newDenominations.Count > 0 Then SaveNewDenominations(context)
        End Sub

        Private Sub SaveChangedDenominations(context As Entities)
            Dim changedIDs = _changedDenominations.Select(Function(x) x.DenominationUID)
            ' Loads only the rows with pending edits, keyed by id; edited items with no stored row
            ' are silently skipped.
            Dim changedActIDs = context.TagesstückelungenSet.Where(Function(x) changedIDs.Contains(x.StückelungUID)).ToDictionary(Function(x) x.StückelungUID, Function(x) x)

            Dim act As Tagesstückelungen = Nothing
            For Each denomination In _changedDenominations
                If changedActIDs.TryGetValue(denomination.DenominationUID, act) Then
                    ' Only employment, day and side terminal are stored; the other Denomination
                    ' fields come from joins when the denominations are read.
                    act.BeschäftigungUID = denomination.EmploymentUID
                    act.Datum = denomination.Day
                    act.NebenkasseUID = denomination.SideTerminalUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedDenominations(context As Entities)
            ' Ids that match no stored row are simply ignored.
            context.TagesstückelungenSet.RemoveRange(context.TagesstückelungenSet.Where(Function(x) _deletedDenominations.Contains(x.StückelungUID)).ToList)
        End Sub

        Private Sub SaveNewDenominations(context As Entities)
            ' New rows keep the DenominationUID already set on each item.
            Dim denominations = _newDenominations.Select(Function(x) New Tagesstückelungen With {.BeschäftigungUID = x.EmploymentUID, .Datum = x.Day, .NebenkasseUID = x.SideTerminalUID, .StückelungUID = x.DenominationUID})
            context.TagesstückelungenSet.AddRange(denominations)
        End Sub

    End Class
End Namespace
