' Buffers additions, edits and deletions of employee role privileges in three in-memory sets and
' writes them to the database only when SaveChanges runs. Reads lay pending state over database
' rows: GetItem checks edited items, then new ones, then the database, while GetItems hides rows
' edited or deleted locally and appends the matching local edits and additions. Each read and the
' parameterless save open their own context from the factory. The overload that takes a context
' lets a caller stage these writes with others before one commit.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Employments
Imports Models.Repositories
Imports StringMethods.Extensions
Imports System.Collections.Generic
Imports System.Data.Entity
Imports System.Linq
Imports System.Linq.Expressions

Namespace Employments
    Public Class EmployeeRolePrivilegesRepository
        Implements IGenericRepository(Of EmployeeRolePrivilege)

#Region "Private Fields"

        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Edited privileges, matched by the entity's own equality; their keys are hidden from
        ''' database reads so the local copy is returned instead.
        ''' </summary>
        Private _changedPrivileges As New HashSet(Of EmployeeRolePrivilege)

        ''' <summary>
        ''' Holds keys rather than objects, so a deletion matches database rows by PrivilegeUID
        ''' whichever instance was passed.
        ''' </summary>
        Private _deletedPrivileges As New HashSet(Of Guid)

        Private _newPrivileges As New HashSet(Of EmployeeRolePrivilege)

#End Region

#Region "Constructor"

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

#End Region

#Region "Public Methods"

        Public Sub Add(item As EmployeeRolePrivilege) Implements IGenericRepository(Of EmployeeRolePrivilege).Add
            If item Is Nothing Then Exit Sub

            If Not _newPrivileges.Contains(item) Then
                _newPrivileges.Add(item)
            End If
        End Sub

        ''' <summary>
        ''' Deleting an item that was only added cancels the addition instead of queuing a database
        ''' delete, since no row exists yet. Either way it leaves the edit set, so a later save does
        ''' not update it. Deleting an already queued key again does nothing.
        ''' </summary>
        Public Sub Delete(item As EmployeeRolePrivilege) Implements IGenericRepository(Of EmployeeRolePrivilege).Delete
            If item Is Nothing Then Exit Sub

            If Not _deletedPrivileges.Contains(item.PrivilegeUID) Then
                If _newPrivileges.Contains(item) Then
                    _newPrivileges.Remove(item)
                Else
                    _deletedPrivileges.Add(item.PrivilegeUID)
                End If

                _changedPrivileges.Remove(item)
            End If
        End Sub

        Public Sub MarkAsChanged(item As EmployeeRolePrivilege) Implements IGenericRepository(Of EmployeeRolePrivilege).MarkAsChanged
            If item Is Nothing Then Exit Sub

            If Not _changedPrivileges.Contains(item) Then
                _changedPrivileges.Add(item)
            End If
        End Sub

        ''' <summary>
        ''' Local edits take precedence over new items, and both over the database; a key queued for
        ''' deletion skips the database lookup and yields Nothing.
        ''' </summary>
        Public Function GetItem(id As Guid) As EmployeeRolePrivilege Implements IGenericRepository(Of EmployeeRolePrivilege).GetItem
            Dim result = _changedPrivileges.FirstOrDefault(Function(x) x.PrivilegeUID = id)
            If result Is Nothing Then
                result = _newPrivileges.FirstOrDefault(Function(x) x.PrivilegeUID = id)
            End If

            If result Is Nothing AndAlso Not _deletedPrivileges.Contains(id) Then
                Using context = _contextFactory.Invoke
                    result = GetPrivileges(context).FirstOrDefault(Function(x) x.PrivilegeUID = id)
                End Using
            End If

            Return result
        End Function

        Public Function GetItems(query As IQuery(Of EmployeeRolePrivilege)) As IEnumerable(Of EmployeeRolePrivilege) Implements IGenericRepository(Of EmployeeRolePrivilege).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using context = _contextFactory.Invoke
                ' Edited keys are excluded along with deleted ones so the stored version of an
                ' edited row is replaced by the edited instance appended below, not listed twice.
                Dim deletedKeys = _changedPrivileges.Select(
                                                Function(x As EmployeeRolePrivilege)
                                                    Return x.PrivilegeUID
                                                End Function
                                            ) _
                                            .Union(_deletedPrivileges)

                ' Applies the key exclusion and the caller's expression in the query, and
                ' materialises the list before the context is disposed.
                Dim result = GetPrivileges(context).
                                Where(Function(x) Not deletedKeys.Contains(x.PrivilegeUID)).
                                Where(query.AsExpression) _
                                .ToList

                ' Local edits and additions are filtered in memory by the same expression through
                ' AsQueryable; the Union lists an instance found in both sets once.
                result.AddRange(
                    _changedPrivileges.Union(_newPrivileges) _
                        .AsQueryable.Where(query.AsExpression)
                    )


                Return result
            End Using
        End Function

        ''' <summary>
        ''' Maps stored numeric ids onto the enum types and stays a query, so further filters run in
        ''' the database.
        ''' </summary>
        Private Function GetPrivileges(context As Entities) As IQueryable(Of EmployeeRolePrivilege)
            Return context.FST_MitarbeiterrollenRechteSet.
                Select(
                    Function(x) New EmployeeRolePrivilege With {
                            .Function = CType(x.FunktionsId, Mitarbeiterrechte),
                            .PrivilegeUID = x.RechtUID,
                            .ProgramId = CType(x.ProgId, ProgrammIds),
                            .RoleUID = x.RolleUID,
                            .Value = x.Wert
                        }
                )
        End Function

        Public Sub ClearChanges() Implements IGenericRepository(Of EmployeeRolePrivilege).ClearChanges
            _changedPrivileges.Clear()
            _deletedPrivileges.Clear()
            _newPrivileges.Clear()
        End Sub

        Public Sub SaveChanges() Implements IGenericRepository(Of EmployeeRolePrivilege).SaveChanges
            ' Avoids creating a context when nothing is pending.
            If _changedPrivileges.Count <> 0 OrElse
               _deletedPrivileges.Count <> 0 OrElse
               _newPrivileges.Count <> 0 Then

                Using context = _contextFactory.Invoke
                    context.Database.Connection.Open()
                    Me.SaveChanges(context)
                    context.SaveChanges
                    ' Runs only after context.SaveChanges returns, so if the commit throws, the
                    ' pending sets remain for another attempt.
                    ClearChanges()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Stages changes on the given context without committing; the caller must commit and then
        ''' call ClearChanges, or the next save stages them again.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedPrivileges.Count > 0 Then
                SaveChangedPrivileges(context)
            End If

            If _deletedPrivileges.Count > 0 Then
                SaveDeletedPrivileges(context)
            End If

            If _newPrivileges.Count > 0 Then
                SaveNewPrivileges(context)
            End If
        End Sub

        Private Sub SaveChangedPrivileges(context As Entities)
            Dim changedPrivilegeUIDs = _changedPrivileges _
                    .Select(
                        Function(x As EmployeeRolePrivilege)
                            Return x.PrivilegeUID
                        End Function
                    )

            ' Loads only the rows whose keys were edited and indexes them by key; an edited item
            ' with no stored row is skipped.
            Dim changedPrivileges = context.FST_MitarbeiterrollenRechteSet _
                    .Where(
                        Function(x As FST_MitarbeiterrollenRechte) changedPrivilegeUIDs.Contains(x.RechtUID)
                    ).ToDictionary(
                            Function(x)
                                Return x.RechtUID
                            End Function,
                            Function(x)
                                Return x
                            End Function
                        )

            Dim currentPrivilege As FST_MitarbeiterrollenRechte = Nothing
            For Each changedPrivilege In _changedPrivileges
                If changedPrivileges.TryGetValue(changedPrivilege.PrivilegeUID, currentPrivilege) Then
                    ' The role key is not copied back, so an edit never moves a privilege to
                    ' another role.
                    currentPrivilege.FunktionsId = changedPrivilege.Function
                    currentPrivilege.ProgId = changedPrivilege.ProgramId
                    currentPrivilege.Wert = changedPrivilege.Value
                End If
            Next
        End Sub

        Private Sub SaveDeletedPrivileges(context As Entities)
            ' Rows are fetched first because RemoveRange needs entities from the context; keys
            ' without a row are ignored.
            context.FST_MitarbeiterrollenRechteSet.RemoveRange(
                context.FST_MitarbeiterrollenRechteSet.Where(Function(x) _deletedPrivileges.Contains(x.RechtUID)).ToList
            )
        End Sub

        Private Sub SaveNewPrivileges(context As Entities)
            ' The projection is deferred and evaluated by AddRange, creating one row per pending
            ' item with the item's own key.
            Dim newPrivileges = _newPrivileges _
                    .Select(
                        Function(x)
                            Return New FST_MitarbeiterrollenRechte With {
                                .FunktionsId = x.Function,
                                .ProgId = x.ProgramId,
                                .RechtUID = x.PrivilegeUID,
                                .RolleUID = x.RoleUID,
                                .Wert = x.Value
                            }
                        End Function
                    )

            context.FST_MitarbeiterrollenRechteSet.AddRange(newPrivileges)
        End Sub

#End Region

    End Class
End Namespace
