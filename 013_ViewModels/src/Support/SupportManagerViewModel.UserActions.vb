' Handles the support manager's user actions and the data lookups behind them. The actions pick an
' editor or a recall employee through the shared editor selector, create follow-up tasks for
' `_selectedSupportEntry`, and open a mail to that entry's customer contact. Each public action
' sets `IsBusy` for its duration, clears it in `Finally`, and sends any exception to
' `_exceptionHandler` instead of letting it escape. The private read-only properties query the
' database fresh on every read, using `_userEmploymentUID` and the filter selections, so callers
' should cache their results rather than read them repeatedly.
Imports System.Collections.ObjectModel
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Models.Repositories
Imports Models.SmartDocx.LinkArgs
Imports Models.Support
Imports Models.Tasks
Imports Models.TaskManagement
Imports ViewModels.Emails.Commands
Imports ViewModels.Support.Querys
Imports ViewModels.Tasks
Imports ViewModels.ValueConverters

Namespace Support
    Partial Public Class SupportManagerViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Asks the selector for an employment scoped to `_newEntryProjectUID` and copies its UID,
        ''' name and icon onto the selected entry; when the selector returns Nothing the entry keeps
        ''' its editor.
        ''' </summary>
        Public Sub ChangeEditor()
            Try
                IsBusy = True
                Dim editor As Employment = _selectEditorCommand.SelectEditor(_newEntryProjectUID, Nothing)
                If editor IsNot Nothing Then
                    _selectedSupportEntry.EditorUID = editor.UID
                    _selectedSupportEntry.EditorName = editor.Name
                    _selectedSupportEntry.EditorImage = editor.Icon
                End If
                ' These two calls run even when no editor was chosen, so the entry is flagged as
                ' changed either way.
                SetSupportEntryChanged()
                OnPropertyChanged(NameOf(SelectedSupportEntryEditorName))
            Catch ex As Exception
                _exceptionHandler.HandleException("Fehler beim wechseln des Bearbeiters", ex, NameOf(ChangeEditor))
            Finally
                IsBusy = False
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same selector as `ChangeEditor`, but it stores the choice in the recall fields
        ''' rather than on the support entry.
        ''' </summary>
        Public Sub SelectRecallEmployment()
            Try
                IsBusy = True
                Dim employment As Employment = _selectEditorCommand.SelectEditor(_newEntryProjectUID, Nothing)
                If employment IsNot Nothing Then
                    _recallFromUID = employment.UID
                    _recallFromName = employment.Name
                    _recallFromShortName = employment.ShortName
                End If
                ' A change notification is raised only for `recallFromName`, so bindings to the
                ' UID or short name are not told about the new values.
                OnPropertyChanged(NameOf(recallFromName))
            Catch ex As Exception
                _exceptionHandler.HandleException("Fehler beim wechseln des Bearbeiters", ex, NameOf(SelectRecallEmployment))
            Finally
                IsBusy = False
            End Try
        End Sub

        ''' <summary>
        ''' Runs only when both a user employment and a support entry are set, and otherwise does
        ''' nothing. The new task gets a fresh UID, and it takes its customer, contact, project,
        ''' department and business from the selected entry, with the entry's `TaskUID` as its
        ''' parent.
        ''' </summary>
        Public Sub CreateTask(TaskKind As TaskArten)
            Try
                IsBusy = True
                If IsUserEmploymentUIDSet AndAlso IsSupportEntrySelected Then
                    Dim newTask As New NewTaskData With {
                        .EditorUID = _selectedSupportEntry.EditorUID,
                        .TaskOrFeedUID = Guid.NewGuid(),
                        .Kind = TaskKind,
                        .CreatorEmploymentUID = _userEmploymentUID,
                        .CustomerUID = _selectedSupportEntry.CustomerUID,
                        .CustomerReferencePartnerUID = _selectedSupportEntry.CustomerContactPartnerUID,
                        .ProjectUID = _selectedSupportEntry.ProjectUID,
                        .DepartmentUID = _selectedSupportEntry.DepartmentUID,
                        .FactoryUID = _selectedSupportEntry.BusinessUID,
                        .ParentTaskOrAnsweredFeedUID = _selectedSupportEntry.TaskUID
                    }
                    _createTaskCommand.CreateTask(newTask, Nothing)
                    ' Only the `Aufgabe` kind bumps the follow-up counter, so a count of 2 becomes
                    ' 3. Other kinds are still created but leave the counter alone, and the
                    ' notification refreshes bindings on the whole entry.
                    If TaskKind = TaskArten.Aufgabe Then
                        _selectedSupportEntry.SequelTasksCount += 1
                        OnPropertyChanged(NameOf(SelectedSupportEntry))
                    End If
                End If
            Catch ex As Exception
                _exceptionHandler.HandleException("Fehler beim erstellen des Feeds", ex, NameOf(CreateTask))
            Finally
                IsBusy = False
            End Try
        End Sub

        Public Sub WriteMail()
            Try
                IsBusy = True
                ' Both the email check and a present contact partner are required. If
                ' `CustomerUID` has no value, `.Value` throws, the outer `Catch` handles it, and
                ' it is reported as a mail-sending error.
                If IsSelectedSupportEntryCustomerContactEmailValid AndAlso _selectedSupportEntry.CustomerContactPartnerUID.HasValue Then
                    Dim linkArgs As New CustomerPartnerArgs With {
                        .CustomerUID = _selectedSupportEntry.CustomerUID.Value,
                        .PartnerUID = _selectedSupportEntry.CustomerContactPartnerUID.Value
                    }
                    _writeMailCommand.WriteMail(SelectedSupportEntryCustomerContactEmail, _selectedSupportEntry.CustomerContactPartnerUID.Value, MailLinkTypen.Kundenpartner, linkArgs)
                Else
                    ' Invalid input is reported directly through the handler with a constructed
                    ' exception rather than thrown, so the outer `Catch` is not reached for this
                    ' case.
                    _exceptionHandler.HandleException("Üngültige E-Mail angegeben!", New Exception("Bitte geben sie eine gültige E-Mail an."), NameOf(WriteMail))
                End If
            Catch ex As Exception
                _exceptionHandler.HandleException("Fehler beim versenden der Mail", ex, NameOf(WriteMail))
            Finally
                IsBusy = False
            End Try
        End Sub

        Public Sub ShowNotification()
            Try
                If IsSupportEntrySelected Then
                    Dim selectedEntry As SupportEntry = _selectedSupportEntry
                End If
            Catch ex As Exception
                _exceptionHandler.HandleException("Fehler beim anzeigen der Benachtichtigung", ex, NameOf(ShowNotification))
            End Try
        End Sub

        ''' <summary>
        ''' Returns (call name, short name, small photo) for the current user. When no employment
        ''' UID is set, or no matching person row exists, it yields `STR_NOEMPLOYMENT`, an empty
        ''' short name and no photo.
        ''' </summary>
        Private ReadOnly Property UserEmploymentInfo As Tuple(Of String, String, Byte())
            Get
                If IsUserEmploymentUIDSet Then
                    Using context As Entities = _contextFactory.Invoke()
                        context.SetAsReadOnly()
                        context.Database.Connection.Open()

                        ' Because of the inner join, an employment without an ADR row gives no
                        ' result and falls back. The photo is loaded after the name, as the MySQL
                        ' provider can't translate a FirstOrDefault inside the projection, and a
                        ' missing photo still yields the name and short name.
                        Dim employee = (From emp In context.ADR_BeschäftigungenSet
                                        Join adr In context.ADRSet On emp.MitarbeiterUID Equals adr.MitarbeiterUID
                                        Where emp.BeschäftigungUID = _userEmploymentUID
                                        Select adr.MitarbeiterUID, adr.Rufname, adr.Kürzel).FirstOrDefault()

                        If employee IsNot Nothing Then
                            ' The first photo row for the person supplies `FotoKlein`; without one
                            ' the tuple still carries the name and short name, with a Nothing
                            ' image.
                            Dim image = context.ADR_FotosSet.FirstOrDefault(Function(s) s.MitarbeiterUID = employee.MitarbeiterUID)
                            Return New Tuple(Of String, String, Byte())(employee.Rufname, employee.Kürzel, If(image IsNot Nothing, image.FotoKlein, Nothing))
                        End If
                        Return New Tuple(Of String, String, Byte())(STR_NOEMPLOYMENT, String.Empty, Nothing)
                    End Using
                Else
                    Return New Tuple(Of String, String, Byte())(STR_NOEMPLOYMENT, String.Empty, Nothing)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Builds a `SupportEntrysQuery` from the current filter selections and the
        ''' `_startDate`/`_endDate` range, and returns the results oldest first by `CreationDay`.
        ''' Without a user employment it returns an empty collection, and every read creates a new
        ''' collection.
        ''' </summary>
        Private ReadOnly Property LoadedSupportEntrys As ObservableCollection(Of SupportEntry)
            Get
                Dim entries As New List(Of SupportEntry)
                If IsUserEmploymentUIDSet Then
                    Dim businessUIDs As IEnumerable(Of Guid) = GetFilterDataValues(_filterBusinesses)
                    Dim departmentUIDs As IEnumerable(Of Guid) = GetFilterDataValues(_filterDepartments)
                    Dim projectUIDs As IEnumerable(Of Guid) = GetFilterDataValues(_filterProjects)
                    ' Task types are taken directly from the items marked `IsSelected`, while the
                    ' UID filters go through `GetFilterDataValues`.
                    Dim taskTyps As IEnumerable(Of TaskArten) = _filterTaskTyps.Where(Function(s) s.IsSelected).Select(Function(s) s.Value)
                    Dim creatorUIDs As IEnumerable(Of Guid) = GetFilterDataValues(_filterCreators)
                    Dim editorUIDs As IEnumerable(Of Guid) = GetFilterDataValues(_filterEditors)
                    Dim query As New SupportEntrysQuery(businessUIDs, departmentUIDs, projectUIDs, taskTyps, creatorUIDs, editorUIDs, _startDate, _endDate)
                    ' The results are materialised with `ToList` here, so the query runs once per
                    ' property read.
                    entries = _supportEntryUnitOfWork.SupportEntrys.GetSupportEntrys(query).OrderBy(Function(s) s.CreationDay).ToList()
                End If
                Return New ObservableCollection(Of SupportEntry)(entries)
            End Get
        End Property

        ''' <summary>
        ''' Supplies default (business, department, project) UIDs for a new entry, and any part not
        ''' found stays `Guid.Empty`. For example, with no user employment set, all three are
        ''' `Guid.Empty` and no query runs.
        ''' </summary>
        Private ReadOnly Property DefaultNewEntryUIDs As Tuple(Of Guid, Guid, Guid)
            Get
                Using context As Entities = _contextFactory.Invoke()
                    context.SetAsReadOnly()
                    Dim businessUID As Guid = Guid.Empty
                    Dim departmentUID As Guid = Guid.Empty
                    Dim projectUID As Guid = Guid.Empty
                    If IsUserEmploymentUIDSet Then
                        Dim employment As ADR_Beschäftigungen = context.ADR_BeschäftigungenSet.FirstOrDefault(Function(s) s.BeschäftigungUID = _userEmploymentUID)
                        If employment IsNot Nothing Then
                            ' The business and department come from the user's home assignment on
                            ' the employment row, and stay empty if that row is missing.
                            businessUID = employment.StammbetriebUID
                            departmentUID = employment.StammabteilungUID
                        End If
                        ' Prefers a non-empty project flagged `StandardFürSupport` that is not
                        ' `Storno`. If none exists, it falls back to the first non-empty,
                        ' non-`Storno` project, and if there is none of those either the project
                        ' stays `Guid.Empty`.
                        Dim project As FST_Projekte = context.FST_ProjekteSet.FirstOrDefault(Function(s) s.ProjektUID <> Guid.Empty AndAlso s.StandardFürSupport = True AndAlso Not s.Storno)
                        If project Is Nothing Then
                            project = context.FST_ProjekteSet.FirstOrDefault(Function(s) s.ProjektUID <> Guid.Empty AndAlso Not s.Storno)
                        End If
                        If project IsNot Nothing Then
                            projectUID = project.ProjektUID
                        End If
                    End If
                    Return New Tuple(Of Guid, Guid, Guid)(businessUID, departmentUID, projectUID)
                End Using
            End Get
        End Property
    End Class
End Namespace
