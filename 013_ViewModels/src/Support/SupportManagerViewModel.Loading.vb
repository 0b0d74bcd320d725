Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Common

Namespace Support
    Partial Public Class SupportManagerViewModel

        ''' <summary>
        ''' Returns (business name, department name, project name, project RTF template) of the
        ''' defaults for new entries; a part that cannot be found is Nothing.
        ''' </summary>
        Private Function GetSettingsData() As Tuple(Of String, String, String, String)
            ' Opens and disposes its own context. It reads the three _newEntry UID fields, so
            ' LoadUserBaseSettingsAsync must set them first, and InitializeSettingsAsync awaits
            ' them in that order.
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' When no row matches the UID, FirstOrDefault yields Nothing, and that part of the
                ' tuple is Nothing.
                Dim businessName = context.FST_BetriebeSet.Where(Function(x) x.BetriebUID = _newEntryBusinessUID).Select(Function(x) x.Bezeichnung).FirstOrDefault()
                Dim departmentName = context.FST_AbteilungenSet.Where(Function(x) x.AbteilungUID = _newEntryDepartmentUID).Select(Function(x) x.Bezeichnung).FirstOrDefault()
                ' Only the name and template columns are fetched. When no project matches, project
                ' is Nothing, and the null-conditional turns both project parts into Nothing.
                Dim project = context.FST_ProjekteSet.Where(Function(x) x.ProjektUID = _newEntryProjectUID).Select(Function(x) New With {x.Bezeichnung, x.Standardvorlage}).FirstOrDefault()
                Return New Tuple(Of String, String, String, String)(businessName, departmentName, project?.Bezeichnung, project?.Standardvorlage)
            End Using
        End Function

        ''' <summary>
        ''' The task states, in their sort order, each preselected.
        ''' </summary>
        Private Function GetStates() As List(Of FilterData(Of Guid))
            ' Runs on a pool thread from LoadStatesAsync. Every state starts selected, so the
            ' state filter initially hides no entries.
            Return _supportEntryUnitOfWork.States.GetStates(StatuswerteTypen.Task, False).
                OrderBy(Function(s) s.SortId).
                Select(Function(s) New FilterData(Of Guid) With {.Color = s.Color, .Icon = s.Icon, .IsSelected = True, .Name = s.Name, .ShortName = s.ShortName, .SortId = s.SortId, .Value = s.StateUID}).
                ToList()
        End Function

        ''' <summary>
        ''' Loads the employments within the global selection as creators and editors, each
        ''' preselected; the editors also hold the entries that have no editor.
        ''' </summary>
        Private Async Function LoadFilterEmployments(ByVal context As Entities) As Task
            Try
                IsBusy = True
                ' The query runs on a pool thread but uses the caller's context.
                ' InitializeFilterAsync awaits each load before the next, so this context never
                ' runs two queries at once. Only non-cancelled employments whose home business and
                ' home department are both in the global lists are returned, so an empty list
                ' yields no employments.
                Dim employments = Await Task.Factory.StartNew(Function()
                                                                  Return (From emp In context.ADR_BeschäftigungenSet
                                                                          Join adr In context.ADRSet On emp.MitarbeiterUID Equals adr.MitarbeiterUID
                                                                          Where Not emp.Storno AndAlso _globalFilterBusinessIds.Contains(emp.StammbetriebUID) AndAlso _globalFilterDepartmentIds.Contains(emp.StammabteilungUID)
                                                                          Order By adr.Rufname
                                                                          Select emp.BeschäftigungUID, adr.Rufname, adr.Kürzel).ToList()
                                                              End Function)
                FilterCreators = New ObservableCollection(Of FilterData(Of Guid))(employments.Select(Function(x) New FilterData(Of Guid) With {.IsSelected = True, .Name = x.Rufname, .ShortName = x.Kürzel, .Value = x.BeschäftigungUID}))
                ' A second, separate set of FilterData objects is built, so ticking an editor does
                ' not tick the matching creator.
                Dim editors = employments.Select(Function(x) New FilterData(Of Guid) With {.IsSelected = True, .Name = x.Rufname, .ShortName = x.Kürzel, .Value = x.BeschäftigungUID}).ToList()
                ' The Guid.Empty item at index 0 stands for entries with no editor. It starts
                ' selected, so those entries stay visible.
                editors.Insert(0, New FilterData(Of Guid) With {.IsSelected = True, .Name = STR_NOEMPLOYMENT, .ShortName = String.Empty, .Value = Guid.Empty})
                FilterEditors = New ObservableCollection(Of FilterData(Of Guid))(editors)
            Catch ex As Exception
                ' If the load fails, any collection not yet replaced keeps its previous contents.
                Me._exceptionHandler.HandleException("Fehler beim laden der Mitarbeiter", ex, NameOf(LoadFilterEmployments))
            Finally
                IsBusy = False
            End Try
        End Function

    End Class
End Namespace
