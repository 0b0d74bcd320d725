Imports System.Data.Entity
Imports HR = Lorvator.DataModels.HumanResources
Imports ORGM = Models.Organization

Namespace Organization
''' <summary>
''' Stellt die Funktionalitäten für die Arbeit mit den TeamMembern bereit.
''' </summary>
''' <remarks>
''' Implementiert die DataLayer-Interfaces: <see cref="ORGM.ITeamMemberRepository"/> 
''' </remarks>
Partial Public Class TeamMemberRepository
    Implements ORGM.ITeamMemberRepository


    ''' <summary>
    ''' Invoked once per save or read. Each call yields a new context, which the Using block
    ''' disposes.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of HR.Entities)

    Sub New(contextFactory As Func(Of HR.Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Die neuen Member.
    ''' </summary>
    Private ReadOnly _newMembers As New HashSet(Of ORGM.TeamMember)

    ''' <summary>
    ''' Eine Liste der geänderten Members.
    ''' </summary>
    ''' <remarks>
    ''' In der Liste befinden sich die Member, welche nach dem letzten Speichervorgang geändert wurden.
    ''' Im Falle eines Rollbacks wird die Liste einfach geleert.
    ''' </remarks>
    Private ReadOnly _changedMembers As New HashSet(Of ORGM.TeamMember)

    ''' <summary>
    ''' Die Ids mit dem Flag "gelöscht"
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="TeamKey"/>
    ''' </remarks>
    Private ReadOnly _deletedMembers As New HashSet(Of TeamKey)

    ''' <summary>
    ''' Holds only the team and employment ids of a deleted assignment, which is all that is needed
    ''' to find its row.
    ''' </summary>
    Private Class TeamKey
        Public Sub New()

        End Sub

        Public Sub New(teamId As Guid, employmentId As Guid)
            Me.TeamId = teamId
            Me.EmploymentId = employmentId
        End Sub

        Public Property TeamId As Guid
        Public Property EmploymentId As Guid
    End Class

    ''' <summary>
    ''' Fügt einen Neue Team-Member in die Liste der neuen Member ein.
    ''' </summary>
    ''' <param name="member"></param>
    Public Sub Add(member As ORGM.TeamMember) Implements ORGM.ITeamMemberRepository.Add
        If member Is Nothing OrElse _newMembers.Contains(member) Then Return
        _newMembers.Add(member)
    End Sub

    ''' <summary>
    ''' Löscht die Membere.
    ''' </summary>
    ''' <param name="member"></param>
    ''' <remarks>
    ''' * Wird eine neue Membere gelöscht, wird sie nur aus den Neuen Membere (_newMembers) entfernt.<br/>
    ''' * Wird eine Membere markiert, welche im System bereits gespeichert ist, wird sie vermerkt und 
    ''' wenn vorhanden, aus der lsite der geänderten Membere (ChangedMembers) entfernt.
    ''' </remarks>
    Public Sub Delete(member As ORGM.TeamMember) Implements ORGM.ITeamMemberRepository.Delete
        If member Is Nothing Then Return
        ' A member that was never saved is just dropped from the pending inserts, so nothing
        ' reaches the database for it.
        If _newMembers.Contains(member) Then
            _newMembers.Remove(member)
            Return
        End If

        _deletedMembers.Add(New TeamKey(member.TeamId, member.EmploymentId))
        ' Dropping it from the changed set keeps SaveChangedMembers from updating a row that is
        ' about to be removed.
        If _changedMembers.Contains(member) Then _changedMembers.Remove(member)
    End Sub

    ''' <summary>
    ''' Markiert einerTeam-Member als geändert.
    ''' </summary>
    ''' <param name="member">Die geänderte Membere.</param>
    Public Sub MarkAsChanged(member As ORGM.TeamMember) Implements ORGM.ITeamMemberRepository.MarkAsChanged
        If member Is Nothing Then Return
        ' New members are skipped because the insert already writes their current values.
        If _newMembers.Contains(member) OrElse _changedMembers.Contains(member) Then Return
        _changedMembers.Add(member)
    End Sub

    ''' <summary>
    ''' Löscht alle geänderten Daten ohne Speichervorgang.
    ''' </summary>
    Public Sub ClearChanges() Implements ORGM.ITeamMemberRepository.ClearChanges
        _newMembers.Clear()
        _changedMembers.Clear()
        _deletedMembers.Clear()
    End Sub

    ''' <summary>
    ''' Speichert die Daten 
    ''' </summary>
    Public Sub SaveChanges() Implements ORGM.ITeamMemberRepository.SaveChanges
        Using context As HR.Entities = _contextFactory.Invoke()
            ' Opening the connection up front lets every query of this save use the same
            ' connection.
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ' Runs only if the save returns without an exception. If it throws, the
            ' pending changes stay queued for another attempt.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Speichert alle Daten mit dem übergebenen Context
    ''' </summary>
    ''' <param name="context">Der Context für die Änderungen.</param>
    ''' <remarks>
    ''' Der übergebene Context bleibt offen, die Verbindung wird nicht geöffnet.
    ''' </remarks>
    Public Sub SaveChanges(context As HR.Entities)
        ' Updates and removals are applied to loaded rows before the new rows are queued with
        ' AddRange.
        If _changedMembers.Count > 0 Then
            SaveChangedMembers(context)
        End If

        If _deletedMembers.Count > 0 Then
            SaveDeletedMembers(context)
        End If

        If _newMembers.Count > 0 Then
            SaveNewMembers(context)
        End If
    End Sub

    Private Sub SaveNewMembers(context As HR.Entities)
        Dim members = _newMembers.Select(Function(member) New HR.ADR_TeamZuordnungen With {
                                         .Befristet = member.IsLimited,
                                         .BeschäftigungUID = member.EmploymentId,
                                         .Ende = member.ValidUntil,
                                         .Funktion = member.Function,
                                         .SortId = member.SortId,
                                         .SortPräfix = member.SortPrefix,
                                         .Start = member.ValidFrom,
                                         .TeamUID = member.TeamId})

        context.ADR_TeamZuordnungenSet.AddRange(members)
    End Sub

    Private Sub SaveChangedMembers(context As HR.Entities)
        Dim ids = _changedMembers.Select(Function(s) s.TeamId).Distinct
        Dim bes = _changedMembers.Select(Function(s) s.EmploymentId).Distinct

        ' This only defines the query. The filter matches rows by employment OR by team, so it is
        ' wide. Each FirstOrDefault below narrows it to one exact team and employment pair and
        ' runs as its own database query.
        Dim sql = From s In context.ADR_TeamZuordnungenSet
                  Where bes.Contains(s.BeschäftigungUID) OrElse ids.Contains(s.TeamUID)
                  Select New With {Key .TeamId = s.TeamUID,
                                   Key .EmploymentId = s.BeschäftigungUID,
                                   Key .member = s}

        Dim dbmember As HR.ADR_TeamZuordnungen


        For Each member In _changedMembers
            dbmember = sql.FirstOrDefault(Function(s) s.EmploymentId = member.EmploymentId AndAlso
                                                      s.TeamId = member.TeamId)?.member
            ' A changed member without a stored row is skipped silently and not inserted.
            If dbmember Is Nothing Then Continue For
            dbmember.Befristet = member.IsLimited
            dbmember.BeschäftigungUID = member.EmploymentId
            dbmember.Ende = member.ValidUntil
            dbmember.Funktion = member.Function
            dbmember.SortId = member.SortId
            dbmember.SortPräfix = member.SortPrefix
            dbmember.Start = member.ValidFrom
            dbmember.TeamUID = member.TeamId
        Next
    End Sub


    Private Sub SaveDeletedMembers(context As HR.Entities)
        For Each member In _deletedMembers
            context.ADR_TeamZuordnungenSet.Remove(
                 context.ADR_TeamZuordnungenSet.FirstOrDefault(
                     Function(s) s.TeamUID = member.TeamId AndAlso
                             s.BeschäftigungUID = member.EmploymentId))
        Next
    End Sub

    ''' <summary>
    ''' The stored team assignments with the employee's name, the reverse of SaveNewMembers; the
    ''' query runs when the caller enumerates it.
    ''' </summary>
    Private Shared Function GetTeamMembers(context As HR.Entities) As IQueryable(Of ORGM.TeamMember)
        Return context.ADR_TeamZuordnungenSet.Select(Function(x) New ORGM.TeamMember With {
            .TeamId = x.TeamUID, .EmploymentId = x.BeschäftigungUID, .EmploymentName = x.ADR_Beschäftigungen.ADR.Rufname,
            .IsLimited = x.Befristet, .ValidFrom = x.Start, .ValidUntil = x.Ende, .Function = x.Funktion,
            .SortId = x.SortId, .SortPrefix = x.SortPräfix})
    End Function

    Public Function GetTeamMembers(teamId As Guid) As IList(Of ORGM.TeamMember) Implements ORGM.ITeamMemberRepository.GetTeamMembers
        Using context As HR.Entities = _contextFactory.Invoke().SetAsReadOnly()
            context.Database.Connection.Open()
            ' ToList loads the rows before the context is disposed at End Using. A deferred query
            ' could not run after that.
            Return GetTeamMembers(context).
                        Where(Function(s) s.TeamId = teamId).
                        ToList
        End Using
    End Function

End Class
End Namespace
