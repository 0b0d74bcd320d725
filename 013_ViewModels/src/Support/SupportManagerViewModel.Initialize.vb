' Drives the view model's startup loading. InitializeAsync runs the filter, settings,
' support-entry, creator-metadata and recall-window steps in that fixed order, and awaits each one
' before the next starts. IsInitializing is raised as true for the whole sequence and false
' afterwards, even when a step throws. The creator data and support entries are fetched on
' thread-pool threads, and the awaiting method assigns the results.
Option Strict On
Option Explicit On

Imports HumanResourcesEnums

Imports Models
Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Services
Imports NodaTime
Imports System.Data.Entity
Imports Models.CustomerManagement
Imports ViewModels.Conga
Imports Newtonsoft.Json
Imports ViewModels.Interfaces
Imports Models.Commands
Imports CongaSupportModels
Imports Models.Common
Imports ExtensionMethods

Namespace Support
    Partial Public Class SupportManagerViewModel
        Inherits ViewModelBase

        Public Async Function InitializeAsync() As Task
            Me._isInitializing = True
            Me.OnPropertyChanged(NameOf(Me.IsInitializing))
            Try
                Await Me.InitializeFilterAsync()
                Await Me.InitializeSettingsAsync()
                Await InitializeSupportEntrysAsync()
                Await Me.InitializeMetaData()
                ' Runs last and synchronously, once every awaited step has completed.
                InitializeRecallWindowData()
            Finally
                ' Cleared in Finally so that a failing step cannot leave the view in the
                ' initializing state.
                Me._isInitializing = False
                Me.OnPropertyChanged(NameOf(Me.IsInitializing))
            End Try
        End Function

        Private Async Function InitializeMetaData() As Task
            Await LoadCreatorDataAsync()
        End Function

        Private Async Function LoadCreatorDataAsync() As Task
            Dim values As Tuple(Of String, String, Byte())
            values = Await Task.Factory.StartNew(Function()
                                                     Using context As New Lorvator.DataModels.HumanResources.Entities
                                                         context.SetAsReadOnly()

                                                         context.Database.Connection.Open()

                                                         ' The tuple is read from UserEmploymentInfo inside
                                                         ' the Using block, while the read-only context and
                                                         ' its open connection are still alive.
                                                         Return Me.UserEmploymentInfo
                                                     End Using
                                                 End Function)

            ' Item1 is the name, Item2 the short name and Item3 the image bytes. These fields are
            ' set directly, so only HeaderText's change is raised afterwards.
            Me._creatorImage = values.Item3

            Me._creatorName = values.Item1

            Me._creatorShortName = values.Item2

            OnPropertyChanged(NameOf(Me.HeaderText))
        End Function

        Public Async Function InitializeSupportEntrysAsync() As Task
            Await LoadSupportEntrysAsync()
        End Function

        ''' <summary>
        ''' With the default True, load failures go to the exception handler with a German message.
        ''' Passing False lets the caller receive the exception instead. In both cases IsBusy is
        ''' cleared in Finally.
        ''' </summary>
        Public Async Function LoadSupportEntrysAsync(Optional handleExceptionWithExceptionHandler As Boolean = True) As Task
            Try
                Me.IsBusy = True

                ' Runs the query on a thread-pool thread so the screen stays responsive. The
                ' filter selections and dates are read on that thread.
                Me.SupportEntrys = Await Task.Factory.StartNew(Function() LoadedSupportEntrys)

            Catch ex As Exception
                If handleExceptionWithExceptionHandler Then
                    Me._exceptionHandler.HandleException("Fehler beim Laden der Support-Einträge", ex, "LoadSupportEntrysAsync")
                Else
                    Throw ex
                End If
            Finally
                Me.IsBusy = False
            End Try
        End Function

    End Class

End Namespace
