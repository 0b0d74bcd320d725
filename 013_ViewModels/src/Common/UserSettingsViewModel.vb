' Reads and writes settings through a settings repository, storing each value as a JSON string in
' the setting's Value. A setting is found by link type, link id and setting type. Reads
' deserialize the stored Value. Writes either add a new setting with a fresh id or update the
' existing one and mark it changed, then persist it through SaveAsync. Each public method sets
' IsBusy on entry and clears it in Finally. Errors go to the optional exception handler instead of
' reaching the caller. The user-bound overloads need a user id; without one, reads return Nothing
' and writes do nothing.
Imports HumanResourcesEnums
Imports Models.Common

Namespace Common

    Public Class UserSettingsViewModel

        Inherits ViewModelBase

        ''' <summary>
        ''' Required; the constructor rejects Nothing, so every method may call it without a null
        ''' check.
        ''' </summary>
        Private _repository As ISettingsRepository

        Private _exceptionHandler As Services.IExceptionHandler

        Private _localizationService As Services.IViewModelStringsService


        ''' <summary>
        ''' When this has no value, the user-bound overloads skip the repository entirely. The
        ''' overloads taking an explicit link type and id ignore it.
        ''' </summary>
        Private _userUID As System.Guid?

        ''' <summary>
        ''' Never Nothing after construction, so Serialize and Deserialize are called without
        ''' checks.
        ''' </summary>
        Private _jsonCommand As IJSONConvertCommand

        ''' <summary>
        ''' Only the repository is required. The handler, localization and JSON services may be
        ''' Nothing; without a JSON service the settings are serialized with Newtonsoft.Json.
        ''' </summary>
        Public Sub New(ByVal repository As ISettingsRepository, ByVal userUID As System.Guid?, Optional ByVal exceptionHandler As Services.IExceptionHandler = Nothing, Optional ByVal localizationService As Services.IViewModelStringsService = Nothing, Optional ByVal jsonCommand As IJSONConvertCommand = Nothing)

            If (repository Is Nothing) Then

                Throw New ArgumentNullException(NameOf(repository))

            End If

            Me._repository = repository
            Me._userUID = userUID
            Me._exceptionHandler = exceptionHandler
            Me._localizationService = localizationService
            ' Falls back to the nested Newtonsoft-based command when no JSON service is supplied.
            Me._jsonCommand = If(jsonCommand, New DefaultJsonCommand())


        End Sub

        ''' <summary>
        ''' Ermittelt, ob ein User angemeldet ist.
        ''' </summary>
        Private ReadOnly Property UserSet As Boolean

            Get

                ' Only checks presence: any Guid value counts as a logged-in user.
                Return (Me._userUID.HasValue)

            End Get

        End Property

        ''' <summary>
        ''' Lädt die Einstellung
        ''' </summary>
        Public Function GetUserSetting(Of T)(ByVal type As Einstellungstypen, ByVal linkTyp As EinstellungenLinkTypen, ByVal linkId As Guid) As T

            Try

                MyBase.IsBusy = True

                ' Unlike the async overloads, this lookup runs on the caller's thread.
                Dim _setting As Models.Common.Setting = Me._repository.GetSetting(linkTyp, linkId, type)

                ' Keine Einstellung eingetragen
                If (_setting Is Nothing) Then

                    ' Return Nothing yields the default of T, so for a value type such as Integer
                    ' a missing setting comes back as 0 and cannot be told apart from a stored 0.
                    Return Nothing

                Else

                    ' If the stored JSON does not fit T, Deserialize throws; the Catch below turns
                    ' that into the default of T.
                    Return _jsonCommand.Deserialize(Of T)(_setting.Value)

                End If

            Catch ex As Exception

                ' Both services are optional: with no handler the exception is swallowed silently,
                ' and with no localization service the message passed is Nothing.
                Me._exceptionHandler?.HandleException(Me._localizationService?.ErrorLoadingUserSettings, ex, NameOf(GetUserSetting))

                Return Nothing

            Finally

                ' Es wird auf das Repository zugegriffen - gilt als beschäftigt.
                MyBase.IsBusy = False

            End Try

        End Function

        ''' <summary>
        ''' Lädt die Einstellung
        ''' </summary>
        Public Async Function GetUserSettingAsync(Of T)(ByVal type As Einstellungstypen) As Task(Of T)

            Try

                MyBase.IsBusy = True

                If (Me.UserSet = True) Then

                    ' The repository call is pushed to the thread pool so the caller is not
                    ' blocked. _userUID.Value is read only after UserSet has confirmed it exists.
                    Dim _setting As Models.Common.Setting = Await Task.Factory.StartNew(Function() Me._repository.GetSetting(EinstellungenLinkTypen.Benutzer, Me._userUID.Value, type))

                    ' Keine Einstellung eingetragen
                    If (_setting Is Nothing) Then

                        Return Nothing

                    Else

                        Return _jsonCommand.Deserialize(Of T)(_setting.Value)

                    End If

                Else

                    Return Nothing

                End If

            Catch ex As Exception

                Me._exceptionHandler?.HandleException(Me._localizationService?.ErrorLoadingUserSettings, ex, NameOf(GetUserSettingAsync))

                Return Nothing

            Finally

                ' Es wird auf das Repository zugegriffen - gilt als beschäftigt.
                MyBase.IsBusy = False

            End Try


        End Function

        ''' <summary>
        ''' Fügt eine neue User-Einstellung hinzu oder überschreibt sie.
        ''' </summary>
        Public Async Function OverwriteOrAddUserSettingAsync(ByVal data As Object, ByVal type As Einstellungstypen) As System.Threading.Tasks.Task

            Try

                MyBase.IsBusy = True

                If (Me.UserSet = True) Then

                    Dim _setting As Models.Common.Setting = Await Task.Factory.StartNew(Function() Me._repository.GetSetting(EinstellungenLinkTypen.Benutzer, Me._userUID.Value, type))

                    If (_setting Is Nothing) Then

                        ' A new setting gets a freshly generated SettingUID and is bound to the
                        ' current user; it is only persisted by the SaveAsync call below.
                        Me._repository.Add(New Models.Common.Setting() With {.LinkTyp = EinstellungenLinkTypen.Benutzer, .LinkUID = Me._userUID.Value, .SettingUID = System.Guid.NewGuid, .Typ = type, .Value = _jsonCommand.Serialize(data)})

                    Else

                        ' The existing entity is updated in place. MarkAsChanged flags it so that
                        ' SaveChanges writes the new value.
                        _setting.Value = _jsonCommand.Serialize(data)
                        Me._repository.MarkAsChanged(_setting)

                    End If

                    ' SaveAsync catches and reports its own exceptions, so a failed save does not
                    ' reach the Catch of this method.
                    Await Me.SaveAsync()

                Else

                    ' Speichern ohne Benutzer-Anmeldung nicht möglich

                End If

            Catch ex As Exception

                ' Reached for lookup, serialization or Add failures, not for save failures.
                Me._exceptionHandler?.HandleException(Me._localizationService?.ErrorSavingUserSettings, ex, NameOf(OverwriteOrAddUserSettingAsync))

            Finally

                ' Es wird auf das Repository zugegriffen - gilt als beschäftigt.
                MyBase.IsBusy = False

            End Try

        End Function

        ''' <summary>
        ''' Fügt eine neue User-Einstellung hinzu oder überschreibt sie
        ''' </summary>
        Public Async Function OverwriteOrAddUserSettingAsync(ByVal data As Object, ByVal type As Einstellungstypen, ByVal linkTyp As EinstellungenLinkTypen, ByVal linkId As Guid) As System.Threading.Tasks.Task

            Try

                MyBase.IsBusy = True

                ' This overload does not depend on _userUID and works without a logged-in user for
                ' any link type and id.
                Dim _setting As Models.Common.Setting = Await Task.Factory.StartNew(Function() Me._repository.GetSetting(linkTyp, linkId, type))

                If (_setting Is Nothing) Then

                    Me._repository.Add(New Models.Common.Setting() With {.LinkTyp = linkTyp, .LinkUID = linkId, .SettingUID = System.Guid.NewGuid, .Typ = type, .Value = _jsonCommand.Serialize(data)})

                Else

                    _setting.Value = _jsonCommand.Serialize(data)
                    Me._repository.MarkAsChanged(_setting)

                End If

                Await Me.SaveAsync()

            Catch ex As Exception

                Me._exceptionHandler?.HandleException(Me._localizationService?.ErrorSavingUserSettings, ex, NameOf(OverwriteOrAddUserSettingAsync))

            Finally

                ' Es wird auf das Repository zugegriffen - gilt als beschäftigt.
                MyBase.IsBusy = False

            End Try

        End Function

        ''' <summary>
        ''' Lädt die Einstellung
        ''' </summary>
        Public Async Function GetUserSettingAsync(ByVal type As Einstellungstypen) As Task(Of String)

            Try

                MyBase.IsBusy = True

                If (Me.UserSet = True) Then

                    ' The null-conditional returns Nothing when no setting exists. The raw stored
                    ' string is returned without deserialization.
                    Return Await Task.Factory.StartNew(Function() Me._repository.GetSetting(EinstellungenLinkTypen.Benutzer, Me._userUID.Value, type)?.Value)

                Else

                    Return Nothing

                End If

            Catch ex As Exception

                Me._exceptionHandler?.HandleException(Me._localizationService?.ErrorLoadingUserSettings, ex, NameOf(GetUserSettingAsync))

                ' A failure returns String.Empty while a missing setting or user returns Nothing,
                ' so callers can distinguish the two cases.
                Return String.Empty

            Finally

                ' Es wird auf das Repository zugegriffen - gilt als beschäftigt.
                MyBase.IsBusy = False

            End Try

        End Function

        ''' <summary>
        ''' Fügt eine neue User-Einstellung hinzu oder überschreibt sie
        ''' </summary>
        Public Async Function OverwriteOrAddUserSettingAsync(ByVal data As String, ByVal type As Einstellungstypen) As System.Threading.Tasks.Task

            Try

                MyBase.IsBusy = True

                If (Me.UserSet = True) Then

                    Dim _setting As Models.Common.Setting = Await Task.Factory.StartNew(Function() Me._repository.GetSetting(EinstellungenLinkTypen.Benutzer, Me._userUID.Value, type))

                    If (_setting Is Nothing) Then

                        ' The string is stored verbatim, not serialized, pairing with the String
                        ' overload of GetUserSettingAsync. The Object overload would run it
                        ' through JSON, so "abc" would be stored there as a quoted JSON string.
                        Me._repository.Add(New Models.Common.Setting() With {.LinkTyp = EinstellungenLinkTypen.Benutzer, .LinkUID = Me._userUID.Value, .SettingUID = System.Guid.NewGuid, .Typ = type, .Value = data})

                    Else

                        _setting.Value = data
                        Me._repository.MarkAsChanged(_setting)

                    End If

                    Await Me.SaveAsync()

                Else

                    ' Speichern ohne Benutzer-Anmeldung nicht möglich

                End If

            Catch ex As Exception

                Me._exceptionHandler?.HandleException(Me._localizationService?.ErrorSavingUserSettings, ex, NameOf(OverwriteOrAddUserSettingAsync))

            Finally

                ' Es wird auf das Repository zugegriffen - gilt als beschäftigt.
                MyBase.IsBusy = False

            End Try

        End Function


        ''' <summary>
        ''' Speichert die Daten in der Datenbank.
        ''' </summary>
        Private Async Function SaveAsync() As Task

            ' Sets IsBusy again, then clears it in its own Finally, which runs before the calling
            ' method's Finally resets it as well.
            Try

                MyBase.IsBusy = True

                ' Commits everything added or marked as changed in the repository, on a
                ' thread-pool task.
                Await Task.Factory.StartNew(Sub() Me._repository.SaveChanges())

            Catch ex As Exception

                Me._exceptionHandler?.HandleException(Me._localizationService?.ErrorSavingUserSettings, ex, NameOf(SaveAsync))


            Finally

                ' Es wird auf das Repository zugegriffen - gilt als beschäftigt.
                MyBase.IsBusy = False

            End Try

        End Function

        ''' <summary>
        ''' Used when no IJSONConvertCommand is injected. It applies Newtonsoft's default settings
        ''' in both directions, so a value round-trips only if T matches the serialized shape.
        ''' </summary>
        Private Class DefaultJsonCommand
            Implements IJSONConvertCommand

            Public Function Serialize(ByVal data As Object) As String Implements IJSONConvertCommand.Serialize
                Return Newtonsoft.Json.JsonConvert.SerializeObject(data)
            End Function

            Public Function Deserialize(Of T)(ByVal json As String) As T Implements IJSONConvertCommand.Deserialize
                Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of T)(json)
            End Function

        End Class

    End Class

End Namespace
