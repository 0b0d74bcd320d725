' Queues employee photo edits in memory and writes them to the database in one batch through a
' context obtained from the injected factory. Add, Delete and MarkAsChanged only record photos in
' three pending sets; nothing reaches the database until SaveChanges runs. SaveChanges applies
' updates, then deletions, then inserts, and commits. GetEmployeePhotos checks the pending sets
' before it queries, so callers see their own uncommitted edits.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration

Public Class EmployeePhotoRepository : Implements Employee.IPhotoRepository

#Region " Construtor "

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        Else
            _contextFactory = contextFactory
        End If
    End Sub

#End Region

#Region " IRepository Implementation "

    ''' <summary>
    ''' Null is ignored, and a photo already queued is not queued twice.
    ''' </summary>
    Public Sub Add(photo As Employee.Photo) Implements Employee.IPhotoRepository.Add
        If photo IsNot Nothing Then
            If Not _added.Contains(photo) Then
                _added.Add(photo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deleting a photo that is still only pending insertion just cancels the insert. For example,
    ''' Add then Delete of the same photo leaves nothing to save. Otherwise only its EmployeeUID is
    ''' queued, and any pending update is dropped.
    ''' </summary>
    Public Sub Delete(photo As Employee.Photo) Implements Employee.IPhotoRepository.Delete
        If photo IsNot Nothing Then
            If _added.Contains(photo) Then
                _added.Remove(photo)
            Else
                _deleted.Add(photo.EmployeeUID)
            End If
            _changed.Remove(photo)
        End If
    End Sub

    Public Sub MarkAsChanged(photo As Employee.Photo) Implements Employee.IPhotoRepository.MarkAsChanged
        If photo IsNot Nothing Then
            If Not _changed.Contains(photo) Then
                _changed.Add(photo)
            End If
        End If
    End Sub

    Public Sub ClearChanges() Implements Employee.IPhotoRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub

    ''' <summary>
    ''' The pending sets are cleared only after context.SaveChanges succeeds. If it throws, the
    ''' Using block disposes the context and the queued work is kept for a retry.
    ''' </summary>
    Public Sub SaveChanges() Implements Employee.IPhotoRepository.SaveChanges
        Using context As Entities = _contextFactory.Invoke
            context.Database.Connection.Open()
            Me.SaveChanges(context)
            context.SaveChanges()
            Me.ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages the pending work on a context the caller supplies, without committing it or clearing
    ''' the queues. The caller must call context.SaveChanges and then ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)

        'Reihenfolge der Methodenaufrufe beachten. Lesen bevor "delete" aufgerufen wird.
        If _changed.Count > 0 Then
            SaveChangedEmployeePhotos(context)
        End If

        If _deleted.Count > 0 Then
            SaveDeletedEmployeePhotos(context)
        End If

        If _added.Count > 0 Then
            SaveNewEmployeePhotos(context)
        End If

    End Sub

    ''' <summary>
    ''' Loads the stored rows for all changed photos in one query, then copies both pictures onto
    ''' the tracked entities so the context's SaveChanges writes them. Changed photos with no stored
    ''' row are skipped.
    ''' </summary>
    Private Sub SaveChangedEmployeePhotos(context As Entities)

        Dim modifiedlUIDs = _changed.Select(Function(x) x.EmployeeUID)

        Dim photoDb = _
            context.ADR_FotosSet _
            .Where(Function(x) modifiedlUIDs.Contains(x.MitarbeiterUID)) _
            .ToDictionary(Function(x) x.MitarbeiterUID, Function(x) x)

        Dim photo As ADR_Fotos = Nothing
        For Each photoModel In _changed
            If photoDb.TryGetValue(photoModel.EmployeeUID, photo) Then
                photo.FotoKlein = photoModel.SmallPicture
                photo.FotoGroß = photoModel.BigPicture
            End If
        Next

    End Sub

    ''' <summary>
    ''' Attaches a new entity holding only the key and marks it Deleted, so the row is removed
    ''' without being read first.
    ''' </summary>
    Private Sub SaveDeletedEmployeePhotos(context As Entities)

        Dim photos = _
            (From uid As Guid In _deleted
            Select New ADR_Fotos With {.MitarbeiterUID = uid})

        For Each photo In photos
            context.Entry(photo).State = EntityState.Deleted
        Next

    End Sub

    Private Sub SaveNewEmployeePhotos(context As Entities)

        Dim photos =
            (From x As Employee.Photo In _added
            Select New ADR_Fotos With {
                .MitarbeiterUID = x.EmployeeUID,
                .FotoKlein = x.SmallPicture,
                .FotoGroß = x.BigPicture
            })

        context.ADR_FotosSet.AddRange(photos)

    End Sub

#End Region

#Region " Properties "

    Private _contextFactory As Func(Of Entities)

    Private _changed As New HashSet(Of Employee.Photo)
    Private _deleted As New HashSet(Of Guid)
    Private _added As New HashSet(Of Employee.Photo)

#End Region

#Region " Methods "

    ''' <summary>
    ''' Pending updates and inserts win over the database, and the queued instance itself is
    ''' returned. A queued deletion returns Nothing without a query.
    ''' </summary>
    Public Async Function GetEmployeePhotos(id As Guid) As Task(Of Employee.Photo) Implements Employee.IPhotoRepository.GetEmployeePhotos

        Dim model = _changed.Union(_added).Where(Function(x) x.EmployeeUID = id).FirstOrDefault
        If model IsNot Nothing Then
            Return model
        End If

        If _deleted.Contains(id) Then
            Return Nothing
        End If

        Using context = _contextFactory.Invoke.SetAsReadOnly

            ' FindAsync looks the photo up by its key, the employee id.
            Dim value As ADR_Fotos = Await context.ADR_FotosSet.FindAsync(id)

            If value Is Nothing Then
                Return Nothing
            Else
                Return _
                    New Employee.Photo With {
                        .EmployeeUID = value.MitarbeiterUID,
                        .SmallPicture = value.FotoKlein,
                        .BigPicture = value.FotoGroß
                    }
            End If

        End Using


    End Function

#End Region

End Class
