''' <summary>
''' The activation dialog: the serial number, the user code to send in and the activation code
''' that comes back, and the modules and limits of the licence. Every entry goes through the
''' checks of the running protection (Protection.w); the dialog grants nothing itself.
''' </summary>
Public Class FLizenzsierung

    ''' <summary>The licence state the splash shows, by the days left until the activation expires.</summary>
    Public Enum ELizenzstatus
        Lizenz_Unknown = 0
        Lizenz_Ok = 1
        Lizenz_Info = 2
        Lizenz_Attention = 3
        Lizenz_NoActivation = 4
        Lizenz_KeineSeriennummer = 5
    End Enum

    Private ReadOnly _programId As Integer
    Private ReadOnly _lizenzDbPfad As String
    Private ReadOnly _lizenzStrukturVersion As Integer
    Private ReadOnly _daysUntilWarning As Integer
    Private ReadOnly _settingsProvider As IProtectionSettingsProvider

    Public Sub New(Database As Datenbanken.DatenbankOleDb,
                   forceShowing As Boolean,
                   programId As Integer,
                   lizenzDbPfad As String,
                   lizenzStrukturVersion As Integer,
                   daysUntilInfo As Integer,
                   daysUntilWarning As Integer,
                   settingsProvider As IProtectionSettingsProvider)
        InitializeComponent()

        _programId = programId
        _lizenzDbPfad = lizenzDbPfad
        _lizenzStrukturVersion = lizenzStrukturVersion
        _daysUntilWarning = daysUntilWarning
        _settingsProvider = settingsProvider
        ' Shown because the licence is not in order: closing is left to the user all the same.
        If forceShowing Then Text &= " erforderlich"

        ShowState()
    End Sub

    ''' <summary>Shows the program mode, the codes and their dates, and the modules and limits.</summary>
    Private Sub ShowState()
        Dim w As Protection = Protection.w
        lvModule.Items.Clear()

        If w Is Nothing Then
            lblStatus.Text = $"Die Lizenzdatei {_lizenzDbPfad} ist nicht geöffnet."
            lblStatus.BackColor = Color.NavajoWhite
            Return
        End If

        lblStatus.Text = w.ProgrammModusToString
        lblStatus.BackColor = If(w.LizenzOK, Color.LightGreen, Color.Salmon)

        txtSeriennummer.Text = w.Seriennummer
        Dim box As WibuBox = Nothing
        lblKunde.Text = $"Kundennummer: {w.Kundennummer}{Environment.NewLine}Dongle: {If(w.GetActiveBox(box), box.SerialNumber, "keines gefunden")}"

        txtNutzercode.Text = w.Nutzercode
        lblNutzercodeAblauf.Text = If(String.IsNullOrEmpty(w.Nutzercode), String.Empty, $"Ohne Aktivierung nutzbar bis {w.NutzercodeAblauf:d}")

        txtAktivierungscode.Text = w.Aktivierungscode
        If String.IsNullOrEmpty(w.Aktivierungscode) Then
            lblAktivierungAblauf.Text = "Nicht aktiviert."
            lblAktivierungAblauf.ForeColor = Color.Red
        Else
            lblAktivierungAblauf.Text = $"Aktiviert bis {w.AktivierungscodeAblauf:d}"
            lblAktivierungAblauf.ForeColor = If(w.AktivierungscodeAblauf.Subtract(Date.Now).TotalDays <= _daysUntilWarning, Color.Red, Color.Black)
        End If

        For Each istModul As Boolean In {True, False}
            For index As Integer = 1 To 9
                lvModule.Items.Add(New ListViewItem({Lizenz.GetDescription(istModul, index), Lizenz.GetValueDescription(istModul, index)}))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Takes the serial number in for the current user and lets the protection judge it anew;
    ''' an empty field removes it. Without a protection the licence file is opened first.
    ''' </summary>
    Private Sub btnSeriennummer_Click(sender As Object, e As EventArgs) Handles btnSeriennummer.Click
        Dim seriennummer As String = txtSeriennummer.Text.Trim

        If Protection.w Is Nothing Then
            Protection.RestoreProtection(_lizenzDbPfad, _lizenzStrukturVersion, _programId, Nothing, Protection.ELizenzUpdateStatus.NotExecuted,
                                         False, String.Empty, Nothing, False, _settingsProvider)
        End If

        If Protection.w IsNot Nothing Then
            If String.IsNullOrEmpty(seriennummer) Then
                Protection.w.ResetSerialNumber(Protection.SerialNumberSource.CurrentUser)
            Else
                Protection.w.SetSerialNumber(seriennummer, Protection.SerialNumberSource.CurrentUser)
            End If

            If Not String.IsNullOrEmpty(Protection.w.Nutzercode) Then TabMain.SelectedTab = tabActivation.Tab
        End If

        ShowState()
    End Sub

    ''' <summary>
    ''' Checks the activation code against the serial number and the dongle; a valid one is kept
    ''' in the settings and the protection judges the licence anew.
    ''' </summary>
    Private Sub btnAktivieren_Click(sender As Object, e As EventArgs) Handles btnAktivieren.Click
        Dim w As Protection = Protection.w
        Dim aktivierungscode As String = txtAktivierungscode.Text.Trim.ToUpper
        Dim abgelaufen As Boolean
        Dim checkState As Protection.ECheckState

        If w Is Nothing OrElse String.IsNullOrEmpty(w.Seriennummer) Then
            MessageBox.Show("Bitte geben Sie zuerst Ihre Seriennummer ein.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            TabMain.SelectedTab = tabSerial.Tab
            Return
        End If

        If w.CheckAktivierungscode(aktivierungscode, True, False, abgelaufen, checkState) Then
            _settingsProvider.AktivierungAC_Code = aktivierungscode
            _settingsProvider.Save()
            w.SetSerialNumber(w.Seriennummer, Protection.SerialNumberSource.CurrentUser)

            If abgelaufen Then
                MessageBox.Show("Dieser Aktivierungscode ist abgelaufen.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        ElseIf checkState = Protection.ECheckState.NoCode Then
            MessageBox.Show("Bitte geben Sie den Aktivierungscode ein.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ShowState()
    End Sub
End Class
