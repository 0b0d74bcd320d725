Imports Lorvator.DataModels.HumanResources

Namespace Assignments
<RepositoryComponent()>
Public Class DepartmentsRepository
    Implements Models.Assignment.IDepartmentsRepository

    ''' <summary>
    ''' Each call to the factory gives a new context, which the calling method owns and disposes.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        ' A missing factory fails at construction, not at the first query.
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory
    End Sub

    Public Function GetDepartments(departmentIds As IEnumerable(Of Guid), Optional deleted As Boolean = False, Optional IfContainsAllItemLoadAll As Boolean = False) As IEnumerable(Of Models.Assignment.Department) Implements Models.Assignment.IDepartmentsRepository.GetDepartments
        ' A null ID list returns an empty array without opening a context.
        If departmentIds Is Nothing Then Return New Models.Assignment.Department() {}

        Using db = _contextFactory.Invoke()
            db.SetAsReadOnly()

            ' Guid.Empty in the list means "all" only when the flag is set. For example,
            ' {Guid.Empty, X} returns every department, not just X. GetAllDepartments opens its
            ' own second context, so db goes unused in this branch.
            If IfContainsAllItemLoadAll AndAlso departmentIds.Contains(Guid.Empty) Then
                Dim departments = Me.GetAllDepartments(deleted)
                Return departments.Where(Function(s) s.DepartmentUID <> Guid.Empty).ToList
            Else
                ' When deleted is False, only rows with Storno False match. When it is True, the
                ' condition is always true, so both kinds are returned.
                Return (From x In db.FST_AbteilungenSet
                        Where departmentIds.Contains(x.AbteilungUID) AndAlso
                              If(deleted = True, True, x.Storno = False)
                        Select x, businesses = CType(x.FST_Betriebe, IEnumerable(Of FST_Betriebe)).Select(Of Guid)(Function(bus) bus.BetriebUID)
                        Select New Models.Assignment.Department With {
                                            .Businesses = businesses.ToList,
                                            .Color = x.Farbe,
                                            .DepartmentUID = x.AbteilungUID,
                                            .Name = x.Bezeichnung,
                                            .Shortname = x.Kürzel,
                                            .SortId = x.SortId
                                        }).ToList
            End If


        End Using

    End Function

    Public Function GetAllDepartments(Optional deleted As Boolean = False) As IEnumerable(Of Models.Assignment.Department) Implements Models.Assignment.IDepartmentsRepository.GetAllDepartments
        Using db = _contextFactory.Invoke()
            db.SetAsReadOnly()

            Return (From x In db.FST_AbteilungenSet
                    Where If(deleted = True, True, x.Storno = False)
                    Select x, businesses = CType(x.FST_Betriebe, IEnumerable(Of FST_Betriebe)).Select(Of Guid)(Function(bus) bus.BetriebUID)
                    Select New Models.Assignment.Department With {
                                  .Businesses = businesses.ToList,
                                  .Color = x.Farbe,
                                  .DepartmentUID = x.AbteilungUID,
                                  .Name = x.Bezeichnung,
                                  .Shortname = x.Kürzel,
                                  .SortId = x.SortId
                              }).ToList
        End Using
    End Function

    Public Function GetBusinessDepartments(businessId As Guid, departments As IEnumerable(Of Guid)) As IEnumerable(Of Models.Assignment.Department) Implements Models.Assignment.IDepartmentsRepository.GetBusinessDepartments
        Using db = _contextFactory.Invoke()
            db.SetAsReadOnly()
            ' An empty departments sequence turns off the ID filter, so every non-deleted
            ' department linked to businessId is returned.
            Dim OnlyCertainItems As Boolean = departments.Count > 0

            ' This method has no deleted option and always skips rows where Storno is set.
            Return (From x In db.FST_AbteilungenSet
                    Where If(OnlyCertainItems = True, departments.Contains(x.AbteilungUID), True) AndAlso
                          x.Storno = False
                    Select x, businesses = CType(x.FST_Betriebe, IEnumerable(Of FST_Betriebe)).Select(Of Guid)(Function(bus) bus.BetriebUID)
                    Where businesses.Contains(businessId)
                    Select New Models.Assignment.Department With {
                                  .Businesses = businesses.ToList,
                                  .Color = x.Farbe,
                                  .DepartmentUID = x.AbteilungUID,
                                  .Name = x.Bezeichnung,
                                  .Shortname = x.Kürzel,
                                  .SortId = x.SortId
                              }).ToList
        End Using
    End Function


End Class
End Namespace
