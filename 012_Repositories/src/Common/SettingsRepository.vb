' Queues setting inserts, updates and deletes in memory and writes them to the database in one
' pass, and reads single settings by link, type and optional value group. Add, Remove and
' MarkAsChanged only edit three pending sets. The parameterless SaveChanges opens a new context,
' applies updates, then deletes, then inserts, commits, and clears the sets. The overload taking a
' context applies the same work without committing or clearing, so a caller can fold it into its
' own save. Each lookup opens its own read-only context and projects the rows to Setting models.
Imports Lorvator
Namespace Common
  <RepositoryComponent>
  Public Class SettingsRepository
    Implements Models.Common.ISettingsRepository

    Private _contextFactory As Func(Of DataModels.HumanResources.Entities)
    ''' <summary>
    ''' Membership in these sets uses the default equality of Setting. Pending deletions keep only
    ''' the UID.
    ''' </summary>
    Private _newSettings As New HashSet(Of Models.Common.Setting)
    Private _deletedSettings As New HashSet(Of Guid)
    Private _changedSettings As New HashSet(Of Models.Common.Setting)

    Public Sub New(ByVal contextFactory As Func(Of DataModels.HumanResources.Entities))
      If contextFactory IsNot Nothing Then
        _contextFactory = contextFactory
      Else
        Throw New ArgumentNullException(NameOf(contextFactory))
      End If
    End Sub

    Public Sub Add(setting As Models.Common.Setting) Implements Models.Common.ISettingsRepository.Add
      If setting IsNot Nothing Then
        If Not _newSettings.Contains(setting) Then
          _newSettings.Add(setting)
        End If
      End If
    End Sub

    ''' <summary>
    ''' If the setting was only queued for insert, it is dropped there and never reaches the
    ''' database; otherwise its UID is queued for deletion. In both cases any pending update for it
    ''' is discarded.
    ''' </summary>
    Public Sub Remove(setting As Models.Common.Setting) Implements Models.Common.ISettingsRepository.Remove
      If setting IsNot Nothing Then
        If _newSettings.Contains(setting) Then
          _newSettings.Remove(setting)
        Else
          _deletedSettings.Add(setting.SettingUID)
        End If

        _changedSettings.Remove(setting)
      End If
    End Sub

    ''' <summary>
    ''' A setting that is pending insert is not also tracked as changed, because the insert already
    ''' writes its current values.
    ''' </summary>
    Public Sub MarkAsChanged(setting As Models.Common.Setting) Implements Models.Common.ISettingsRepository.MarkAsChanged
      If setting IsNot Nothing Then
        If (Not _newSettings.Contains(setting)) AndAlso (Not _changedSettings.Contains(setting)) Then
          _changedSettings.Add(setting)
        End If
      End If
    End Sub

    ''' <summary>
    ''' ClearChanges runs only after dbContext.SaveChanges returns. If the commit throws, the
    ''' pending sets stay intact and the save can be repeated.
    ''' </summary>
    Public Sub SaveChanges() Implements Models.Common.ISettingsRepository.SaveChanges
      Using dbContext As DataModels.HumanResources.Entities = _contextFactory.Invoke()
        dbContext.Database.Connection.Open()

        SaveChanges(dbContext)
        dbContext.SaveChanges()
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Applies updates, deletes and inserts in that order but neither commits nor clears; the
    ''' caller must do both. Empty sets are skipped, so no query is issued for them.
    ''' </summary>
    Public Sub SaveChanges(context As DataModels.HumanResources.Entities)
      If _changedSettings.Count > 0 Then
        SaveChangedSettings(context)
      End If

      If _deletedSettings.Count > 0 Then
        SaveDeletedSettings(context)
      End If

      If _newSettings.Count > 0 Then
        SaveNewSettings(context)
      End If
    End Sub

    Private Sub SaveNewSettings(context As DataModels.HumanResources.Entities)

      ' The enum values are cast to Integer for the stored columns.
      context.EinstellungenSet.AddRange(
        _newSettings.Select(
          Function(x) New DataModels.HumanResources.Einstellungen() With {
            .LinkTyp = CType(x.LinkTyp, Integer),
            .LinkUID = x.LinkUID,
            .EinstellungUID = x.SettingUID,
            .SystemId = x.SystemId,
            .Typ = CType(x.Typ, Integer),
            .Wert = x.Value,
            .Wertgruppe = x.ValueGroup
          }
        ))
    End Sub

    Private Sub SaveChangedSettings(context As DataModels.HumanResources.Entities)
      ' Fetches all affected rows in one query keyed by UID. For example, with changed UIDs A and
      ' B where only A is stored, only A's row is updated and B is skipped without error.
      Dim settingUids = _changedSettings.Select(Function(s) s.SettingUID)

      Dim existingsettings =
        context.EinstellungenSet _
          .Where(Function(s) settingUids.Contains(s.EinstellungUID)) _
          .ToDictionary(Function(s) s.EinstellungUID, Function(s) s)

      Dim currentSetting As DataModels.HumanResources.Einstellungen = Nothing

      For Each changedSetting In _changedSettings
        If existingsettings.TryGetValue(changedSetting.SettingUID, currentSetting) Then

          With currentSetting
            .EinstellungUID = changedSetting.SettingUID
            .LinkTyp = changedSetting.LinkTyp
            .LinkUID = changedSetting.LinkUID
            .SystemId = changedSetting.SystemId
            .Typ = changedSetting.Typ
            .Wert = changedSetting.Value
            .Wertgruppe = changedSetting.ValueGroup
          End With

        End If
      Next
    End Sub

    Private Sub SaveDeletedSettings(context As DataModels.HumanResources.Entities)

      ' Only rows whose UID is in the pending set are removed; UIDs with no stored row remove
      ' nothing.
      context.EinstellungenSet.RemoveRange(
        context.EinstellungenSet _
          .Where(Function(s) _deletedSettings.Contains(s.EinstellungUID)))
    End Sub

    Public Sub ClearChanges() Implements Models.Common.ISettingsRepository.ClearChanges
      _newSettings.Clear()
      _deletedSettings.Clear()
      _changedSettings.Clear()
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row matches. If several rows match, the first one the query yields
    ''' is returned.
    ''' </summary>
    Public Function GetSetting(LinkTyp As HumanResourcesEnums.EinstellungenLinkTypen, LinkUID As Guid, Typ As HumanResourcesEnums.Einstellungstypen) As Models.Common.Setting Implements Models.Common.ISettingsRepository.GetSetting
      Dim setting As Models.Common.Setting
      Using dbContext = _contextFactory()

        dbContext.SetAsReadOnly()
        dbContext.Database.Connection.Open()

        setting =
          GetSettings(dbContext) _
            .FirstOrDefault(Function(s) s.LinkTyp = LinkTyp AndAlso s.LinkUID = LinkUID AndAlso s.Typ = Typ)

      End Using

      Return setting
    End Function

    ''' <summary>
    ''' Same lookup, but the value group must also be equal.
    ''' </summary>
    Public Function GetSetting(LinkTyp As HumanResourcesEnums.EinstellungenLinkTypen, LinkUID As Guid, Type As HumanResourcesEnums.Einstellungstypen, valueGroup As String) As Models.Common.Setting Implements Models.Common.ISettingsRepository.GetSetting
      Dim setting As Models.Common.Setting
      Using dbContext = _contextFactory()

        dbContext.SetAsReadOnly()
        dbContext.Database.Connection.Open()

        setting =
          GetSettings(dbContext) _
            .FirstOrDefault(Function(s) s.LinkTyp = LinkTyp AndAlso s.LinkUID = LinkUID AndAlso s.Typ = Type AndAlso s.ValueGroup = valueGroup)

      End Using

      Return setting
    End Function

    ''' <summary>
    ''' Returns an IQueryable, so the caller's filter is composed into the query. The result must be
    ''' enumerated while the context is still open.
    ''' </summary>
    Private Function GetSettings(context As DataModels.HumanResources.Entities) As IQueryable(Of Models.Common.Setting)

      Return context.EinstellungenSet _
      .Select(Function(x) New Models.Common.Setting With {
          .LinkTyp = x.LinkTyp, .LinkUID = x.LinkUID, .SettingUID = x.EinstellungUID,
          .SystemId = x.SystemId, .Typ = x.Typ, .Value = x.Wert, .ValueGroup = x.Wertgruppe
          })
    End Function

  End Class
End Namespace
