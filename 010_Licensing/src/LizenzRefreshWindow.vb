Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports WinFormsHelpers

Partial Public Class LizenzRefreshWindow
    ''' <summary>
    ''' Decides whether TryDownloadLizenz closes the window once a run finishes. Success and Failure
    ''' are both judged only against ELizenzUpdateStatus.ExecutedAndOK, so any other status counts
    ''' as failure.
    ''' </summary>
    Public Enum EExitIf
        Never
        Success
        Failure
        Always
    End Enum
    ''' <summary>
    ''' Status of one license update run, which TryDownloadLizenz returns. Failed is written by the
    ''' helper methods when an error is caught. ExecutedAndOK is set only after the move and the
    ''' access rule have both succeeded.
    ''' </summary>
    Public Enum ELizenzUpdateStatus
        Failed = -1
        NotExecuted = 0
        Executing = 1
        WaitingForApplicationRestart = 2
        ExecutedAndOK = 3
    End Enum

    ''' <summary>
    ''' Callback that takes no arguments. It is invoked once after a run that ends in ExecutedAndOK,
    ''' and this happens before the window may close.
    ''' </summary>
    Public Delegate Sub OnSuccessHandlerDelegate()

    ''' <summary>
    ''' Removes an existing file at the destination so that the later move does not collide with it.
    ''' The status is passed ByRef. It is set to Failed only when an UnauthorizedAccessException
    ''' reaches the outer handler; otherwise the caller's value is left unchanged.
    ''' </summary>
    Private Sub DeleteOldLicenseFileFromDestination(FileToDelete As String, MessageStart As String, MessageError As String, ByRef DownloadLizenz As ELizenzUpdateStatus)
        Try
            If My.Computer.FileSystem.FileExists(FileToDelete) Then
                txtProtokoll.Text &= MessageStart
                Application.DoEvents()
                ' A failed silent delete is not reported here. The FileExists re-check below
                ' detects it and falls back to the interactive delete.
                Try
                    File.Delete(FileToDelete)
                Catch ex As Exception

                End Try
                If My.Computer.FileSystem.FileExists(FileToDelete) Then
                    Dim msg As String = $"Sie werden jetzt vom Betriebssystem aufgefordert, das Löschen der Datei {FileToDelete} zu erlauben."
                    MessageBox.Show(msg, _strAssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' AllDialogs lets the operating system show its own prompts, for example for
                    ' permission. ThrowException turns a cancel by the user into an exception.
                    ' Only UnauthorizedAccessException is caught below, so other exceptions go up
                    ' to the caller's handler.
                    My.Computer.FileSystem.DeleteFile(FileToDelete, FileIO.UIOption.AllDialogs, FileIO.RecycleOption.DeletePermanently, FileIO.UICancelOption.ThrowException)
                End If
            End If
        Catch ex As UnauthorizedAccessException
            UAC.CanElevateToAdmin()
            Dim p As String = $": Das Löschen der Datei {FileToDelete} benötigt besondere Berechtigungen. Bitte löschen Sie die Datei von Hand."
            txtProtokoll.Text &= vbCrLf & vbCrLf & MessageError & p & vbCrLf
            Application.DoEvents()
            MessageBox.Show(String.Format(MessageError & ": {0}", p), _strAssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DownloadLizenz = ELizenzUpdateStatus.Failed
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a copy of the license file from the per-user VirtualStore, which would otherwise be
    ''' read instead of the new file. The path is built by removing the drive root from _strCopyTo
    ''' and appending the rest under LocalAppData\VirtualStore. For example,
    ''' C:\Programme\App\lic.dat becomes &lt;LocalAppData&gt;\VirtualStore\Programme\App\lic.dat.
    ''' </summary>
    Private Sub DeleteLicenseFileFromFromVirtualStore()
        With My.Computer.FileSystem
            Dim RootDirectory As String = .GetDriveInfo(_strCopyTo).RootDirectory.ToString
            Dim RemainingToLicenseFile As String = _strCopyTo.Substring(RootDirectory.Length)
            Dim VirtualLicensePath As String = .CombinePath(.CombinePath(Lorvator.IO.SpecialFolders.LocalUserFolders.LocalAppDataPath, "VirtualStore"), RemainingToLicenseFile)
            If .FileExists(VirtualLicensePath) Then
                txtProtokoll.Text &= $"{vbCrLf}{vbCrLf}Lizenzdatei im VirtualStore gefunden. Ort : {VirtualLicensePath}"
                Application.DoEvents()
                ' The exception is kept rather than rethrown, so the outcome can be logged.
                ' Success is decided by whether the file still exists, not by whether an exception
                ' occurred.
                Dim ex As Exception = Nothing
                Try
                    .DeleteFile(VirtualLicensePath)
                Catch ex1 As Exception
                    ex = ex1
                End Try

                Dim msg As String
                If .FileExists(VirtualLicensePath) Then
                    msg = $"{vbCrLf}Lizenzdatei im VirtualStore konnte nicht gelöscht werden. Ort : {VirtualLicensePath}"
                    If ex IsNot Nothing Then
                        msg &= $"{vbCrLf}{ex}"
                    End If
                Else
                    msg = $"{vbCrLf}Lizenzdatei im VirtualStore wurde gelöscht."
                End If
                txtProtokoll.Text &= vbCrLf & msg
                Application.DoEvents()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs in two stages: first the move, then widening the access rights. If the move fails, the
    ''' method logs the error, sets Failed and returns without touching the rights. ExecutedAndOK is
    ''' written only when both stages succeed.
    ''' </summary>
    Private Sub MoveDownloadedLicenseFileToDestination(ByRef DownloadLizenz As ELizenzUpdateStatus)
        Try
            txtProtokoll.Text &= $"{vbCrLf}{vbCrLf}Verschieben der Quelldatei: {_strCopyTo}"
            Application.DoEvents()
            ' With UICancelOption.ThrowException, a cancel in the system dialog lands in the Catch
            ' below. The result is then treated like any other move error.
            My.Computer.FileSystem.MoveFile(_strDownLoadTo, _strCopyTo, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
            txtProtokoll.Text &= $"{vbCrLf}{vbCrLf}Verschieben der Quelldatei: OK"
            Application.DoEvents()
        Catch ex As Exception
            txtProtokoll.Text &= $"{vbCrLf}{vbCrLf}Verschieben der Quelldatei der Datei: {ex.Message}"
            Application.DoEvents()
            MessageBox.Show($"Fehler beim Verschieben der Quelldatei: {ex.Message}", _strAssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DownloadLizenz = ELizenzUpdateStatus.Failed
            Exit Sub
        End Try

        Try
            txtProtokoll.Text &= $"{vbCrLf}{vbCrLf}Allen Benutzern Zugriffsrechte erteilen: {_strCopyTo}"
            Application.DoEvents()
            Dim dInfo As New DirectoryInfo(_strCopyTo)
            Dim dSecurity As DirectorySecurity = dInfo.GetAccessControl()
            ' Grants the well-known Local SID full control, with container and object inheritance.
            ' NoPropagateInherit limits inheritance to direct children only. The rule is added to
            ' the existing access control list and does not replace it.
            dSecurity.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.LocalSid, Nothing), FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.NoPropagateInherit, AccessControlType.Allow))
            dInfo.SetAccessControl(dSecurity)
            txtProtokoll.Text &= $"{vbCrLf}{vbCrLf}Allen Benutzern Zugriffsrechte erteilen: OK"
            Application.DoEvents()
            DownloadLizenz = ELizenzUpdateStatus.ExecutedAndOK
        Catch ex As Exception
            txtProtokoll.Text &= $"{vbCrLf}{vbCrLf}Allen Benutzern Zugriffsrechte erteilen: {ex.Message}"
            Application.DoEvents()
            MessageBox.Show($"Fehler beim Erteilen der Zugriffsrechte für alle Benutzer: {ex.Message}", _strAssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DownloadLizenz = ELizenzUpdateStatus.Failed
        End Try

    End Sub

    ''' <summary>
    ''' Runs the whole download, delete and move under another account only when both the user name
    ''' and the password are non-blank. Disposing the impersonator at End Using restores the
    ''' original identity after the run.
    ''' </summary>
    Private Function DownloadLizenz() As ELizenzUpdateStatus
        Dim result As ELizenzUpdateStatus
        If String.IsNullOrWhiteSpace(_folderUser) OrElse String.IsNullOrWhiteSpace(_folderUserPassword) Then
            result = TryDownloadLizenz()
        Else
            Using New Rights.Impersonator(_folderUser, _folderUserPassword)
                result = TryDownloadLizenz()
            End Using
        End If
        Return result
    End Function

    ''' <summary>
    ''' Disables both buttons while the run is active. The Finally block turns them back on whether
    ''' the run succeeds, fails or throws. The button text changes so that a later click reads as a
    ''' restart.
    ''' </summary>
    Private Function TryDownloadLizenz() As ELizenzUpdateStatus
        Dim result As ELizenzUpdateStatus = ELizenzUpdateStatus.NotExecuted
        With btnStart
            .Enabled = False
            .Text = "Erneut starten"
        End With
        btnExit.Enabled = False
        prgDownload.Visible = True
        lblStatus.Visible = True
        Label1.Visible = True
        Dim ex As Exception = Nothing
        Try
            ' Creates the parent folder of the download target first, because the downloader
            ' writes straight to _strDownLoadTo.
            My.Computer.FileSystem.CreateDirectory(My.Computer.FileSystem.GetParentPath(_strDownLoadTo))
            ' If DownloadFileWithProgress returns False, result stays Executing. That is not
            ' ExecutedAndOK, so EExitIf.Failure still closes the window, for example.
            result = ELizenzUpdateStatus.Executing
            ' A new downloader is created for each run. Because the field is WithEvents, the
            ' handlers below are attached to the current instance.
            _Downloader = New WebFileDownloader()
            If _Downloader.DownloadFileWithProgress(_strURL, _strDownLoadTo, _blnUsePing, _strDomain, _intTimeOut, ex) Then
                ' Order matters here. The VirtualStore copy and the old destination file are
                ' removed before the move, so the moved file is the only one found afterwards.
                DeleteLicenseFileFromFromVirtualStore()
                txtProtokoll.Text &= String.Format("{0}{0}Lizenzdatei wird verschoben...{0}Quelle: {1}{0}Ziel: {2}", vbCrLf, _strDownLoadTo, _strCopyTo)
                Application.DoEvents()
                DeleteOldLicenseFileFromDestination(_strCopyTo, $"{vbCrLf}{vbCrLf}Löschen der Zieldatei: {_strCopyTo}", "Fehler beim Löschen der Zieldatei", result)
                MoveDownloadedLicenseFileToDestination(result)
            End If
        Catch ex1 As Exception
            ex = ex1
            MessageBox.Show($"Fehler: {ex.Message}", _strAssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = ELizenzUpdateStatus.Failed
        Finally
            btnStart.Enabled = True
            btnExit.Enabled = True
        End Try

        If result = ELizenzUpdateStatus.ExecutedAndOK AndAlso _OnSuccessHandler IsNot Nothing Then
            _OnSuccessHandler.Invoke()
        End If

        ' Worked example: with _ExitIf = Success and result ExecutedAndOK, the window closes. With
        ' result Failed or Executing, it stays open so the log can be read. EExitIf.Never leaves
        ' it open in every case.
        Select Case _ExitIf
            Case EExitIf.Success
                If result = ELizenzUpdateStatus.ExecutedAndOK Then
                    Close()
                End If
            Case EExitIf.Failure
                If result <> ELizenzUpdateStatus.ExecutedAndOK Then
                    Close()
                End If
            Case EExitIf.Always
                Close()
            Case EExitIf.Never
        End Select
        Return result
    End Function


    ''' <summary>
    ''' Temporary location for the download. The file is moved from here to _strCopyTo afterwards.
    ''' </summary>
    Private ReadOnly _strDownLoadTo As String
    Private ReadOnly _strURL As String
    ''' <summary>
    ''' Not ReadOnly, because chkPing_CheckedChanged updates it. Each new run reads the current
    ''' value.
    ''' </summary>
    Private _blnUsePing As Boolean
    Private ReadOnly _strDomain As String
    Private ReadOnly _intTimeOut As Integer
    ''' <summary>
    ''' Final path of the license file. It is also used for the VirtualStore path and for the
    ''' Explorer link.
    ''' </summary>
    Private ReadOnly _strCopyTo As String
    Private ReadOnly _blnAutostart As Boolean
    Private ReadOnly _blnSilent As Boolean
    Private ReadOnly _ExitIf As EExitIf
    Private ReadOnly _strAssemblyName As String
    Private ReadOnly _blnEmbedded As Boolean
    Private ReadOnly _OnSuccessHandler As OnSuccessHandlerDelegate
    Private ReadOnly _folderUser As String
    Private ReadOnly _folderUserPassword As String
    Public Sub New(URL As String,
                   UsePing As Boolean, Domain As String,
                   TimeOut As Integer, DownLoadTo As String,
                   CopyTo As String,
                   Autostart As Boolean,
                   Silent As Boolean,
                   ExitIf As EExitIf,
                   AssemblyName As String,
                   Embedded As Boolean,
                   AssemblyVersion As String,
                   Optional OnSuccessHandler As OnSuccessHandlerDelegate = Nothing,
                   Optional folderUser As String = Nothing,
                   Optional folderPassword As String = Nothing)
        ' Ping is used only when allowPing and UsePing are both True. The result also decides
        ' whether the ping checkbox is shown and checked.
        Dim allowPing As Boolean = False
        InitializeComponent()
        _strDownLoadTo = DownLoadTo
        _strURL = URL
        _blnUsePing = allowPing And UsePing
        _strDomain = Domain
        _intTimeOut = TimeOut
        _strCopyTo = CopyTo
        _blnAutostart = Autostart
        _blnSilent = Silent
        _ExitIf = ExitIf
        _strAssemblyName = AssemblyName
        _blnEmbedded = Embedded
        _OnSuccessHandler = OnSuccessHandler
        _folderUser = folderUser
        _folderUserPassword = folderPassword
        chkPing.Visible = _blnUsePing
        chkPing.Checked = _blnUsePing
        ' The designer text of chkPing is used as a format string, and its {0} placeholder is
        ' replaced by the domain.
        chkPing.Text = String.Format(chkPing.Text, Domain)
        ' In embedded mode the exit button is hidden, and the start button is widened to end where
        ' the exit button ended. For example, with start Left 10, exit Left 200 and exit Width 90,
        ' the new start width is 280.
        If _blnEmbedded Then
            btnExit.Visible = False
            btnStart.Width = btnExit.Left + btnExit.Width - btnStart.Left
        End If


        Text = $"{AssemblyName} {AssemblyVersion}"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clears the previous log before each manual run.
    ''' </summary>
    Private Sub bntStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        txtProtokoll.Text = String.Empty
        DownloadLizenz()
    End Sub

    Private Sub LizenzRefresh_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Application.DoEvents()
        ' In silent mode the window is not shown, but an autostarted run still happens during
        ' Load.
        If Not _blnSilent Then Show()
        Application.DoEvents()
        If _blnAutostart Then DownloadLizenz()
    End Sub

    Private WithEvents _Downloader As WebFileDownloader

    Private Sub _Downloader_FileDownloadSizeObtained(ByVal iFileSize As Long) Handles _Downloader.FileDownloadSizeObtained
        txtProtokoll.Text &= $"{vbCrLf}{vbCrLf}Download gestartet...{vbCrLf}URL: {_Downloader.CurrentUrl}"
        Application.DoEvents()
        prgDownload.Value = 0
        ' CInt requires the size to be at most Integer.MaxValue; a larger value raises an
        ' OverflowException. Value is reset first, so it is never above the new Maximum.
        prgDownload.Maximum = CInt(iFileSize)
    End Sub

    Private Sub _Downloader_FileDownloadComplete() Handles _Downloader.FileDownloadComplete
        ' Setting Value to Maximum fills the bar, even if the last progress event reported less
        ' than the full size.
        prgDownload.Value = prgDownload.Maximum
        prgDownload.Visible = False
        lblStatus.Visible = False
        Label1.Visible = False
        txtProtokoll.Text &= $"{vbCrLf}Die Datei wurde vollständig heruntergeladen!"
    End Sub

    Private Sub _Downloader_FileDownloadFailed(ByVal ex As System.Exception) Handles _Downloader.FileDownloadFailed
        txtProtokoll.Text &= $"{vbCrLf}Ein Fehler ist während des Downloads aufgetreten: {ex.Message}"
        Windows.Forms.MessageBox.Show("Ein Fehler ist während des Downloads aufgetreten: " & ex.Message, _strAssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub _Downloader_AmountDownloadedChanged(ByVal iNewProgress As Long) Handles _Downloader.AmountDownloadedChanged
        ' ProgressBar.Value must stay between Minimum and Maximum, so the reported progress must
        ' not exceed the size obtained earlier.
        prgDownload.Value = CInt(iNewProgress)
        lblStatus.Text = $"{WebFileDownloader.FormatFileSize(iNewProgress)} von {WebFileDownloader.FormatFileSize(prgDownload.Maximum)} heruntergeladen"
        Application.DoEvents()
    End Sub

    Private Sub _Downloader_PingingDomain(ByVal Domain As String, ByVal TimeOut As Integer) Handles _Downloader.PingingDomain
        txtProtokoll.Text &= $"{vbCrLf}Ping {Domain} mit {TimeOut}ms Timeout"
        Application.DoEvents()
    End Sub

    Private Sub lnkLizenzFolder_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLizenzFolder.LinkClicked
        Try
            ' The /select switch opens Explorer with the license file highlighted in its folder.
            ' The quotes keep paths that contain spaces as one argument.
            Shell($"explorer.exe /e, /select, ""{_strCopyTo}""", AppWinStyle.NormalFocus)
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.ToString, _strAssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub chkPing_CheckedChanged(sender As Object, e As EventArgs) Handles chkPing.CheckedChanged
        _blnUsePing = chkPing.Checked
    End Sub

    Private Sub _Downloader_PingingDomainOK(ByVal Domain As String, ByVal TimeOut As Integer) Handles _Downloader.PingingDomainOK
        txtProtokoll.Text &= $"{vbCrLf}Ping {Domain} mit {TimeOut}ms Timeout: OK"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The exception that comes with the event is not logged. Only the failure itself is written to
    ''' the log.
    ''' </summary>
    Private Sub _Downloader_PingingDomainFailed(ByVal Domain As String, ByVal TimeOut As Integer, ByVal ex As Exception) Handles _Downloader.PingingDomainFailed
        txtProtokoll.Text &= $"{vbCrLf}Ping {Domain} mit {TimeOut}ms Timeout: Fehlgeschlagen"
        Application.DoEvents()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Close()
    End Sub
End Class
