' Shows a dialog for choosing a serial number from a text file read as an INI file, and returns
' the choice through Seriennummer with DialogResult.OK. A serial counts for this program when it
' has five dash-separated parts, part 0 equals Protection.w.ProgrammID, and part 3 after its first
' character equals Protection.w.Programmversion. The file path is remembered in the current user's
' registry. On load, a stored path fills the two path labels and calls LoadSerials; otherwise a
' hint panel covers the list. Picking a file through either button also refills the labels and
' reloads the list. The code relies on the labels' Tag values holding the directory and file name
' that FileName combines.
Imports System.IO
Imports Infragistics.Win.UltraWinListView
Imports Lorvator.IO
Imports Licensing.MelsaTix

Public Class SerNrAuswahl

    ''' <summary>
    ''' Holds the full serial text that was accepted; it stays empty until btnÜbernehmen validates a
    ''' selection.
    ''' </summary>
    Private _Seriennummer As String = String.Empty
    Public Property Seriennummer As String
        Get
            Return _Seriennummer
        End Get
        Set(ByVal value As String)
            _Seriennummer = value
        End Set
    End Property

    ''' <summary>
    ''' Starts True so that CheckedChanged events raised while InitializeComponent sets up the
    ''' checkbox do not call LoadSerials; New clears it afterwards.
    ''' </summary>
    Private _FillMode As Boolean = True
    Private Property FillMode As Boolean
        Get
            Return _FillMode
        End Get
        Set(value As Boolean)
            _FillMode = value
        End Set
    End Property

    ''' <summary>
    ''' Each read goes to the registry again instead of being cached, so the Load handler queries
    ''' the registry up to four times.
    ''' </summary>
    Private Property SerialFilePath As String
        Get
            Return ReadSerialFilePath()
        End Get
        Set(ByVal value As String)
            WriteSerialFilePath(value)
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when either Tag is missing, and FileExists then rejects it, so
    ''' LoadSerials does nothing before a file is chosen.
    ''' </summary>
    Private ReadOnly Property FileName As String
        Get
            If lblFilePath.Tag Is Nothing OrElse lblFileName.Tag Is Nothing Then Return String.Empty
            Return My.Computer.FileSystem.CombinePath(lblFilePath.Tag.ToString, lblFileName.Tag.ToString)
        End Get
    End Property

    Private Function ReadSerialFilePath() As String
        Dim rk As Microsoft.Win32.RegistryKey = Nothing
        ' The key is opened read-only; if it does not exist, the result is an empty path and the
        ' dialog shows the hint panel.
        rk = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Lorvator", Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree)
        If Not (rk Is Nothing) Then
            ReadSerialFilePath = rk.GetValue("SerialFilePath", String.Empty).ToString
        Else
            ReadSerialFilePath = ""
        End If
    End Function

    Private Sub WriteSerialFilePath(ByVal value As String)
        Dim rk As Microsoft.Win32.RegistryKey = Nothing
        ' Registry key names are case-insensitive, so this is the same key that ReadSerialFilePath
        ' opens; CreateSubKey creates it on first save.
        rk = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\Lorvator", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        If Not rk Is Nothing Then
            rk.SetValue("SerialFilePath", value)
        End If
    End Sub

    Private Sub btnÜbernehmen_Click(sender As Object, e As EventArgs) Handles btnÜbernehmen.Click
        ' Without a selection the click does nothing; the button is normally disabled then by
        ' lvSerials_ItemSelectionChanged.
        If lvSerials.SelectedItems.Count > 0 Then

            ' The item key is the full serial text, because LoadSerials builds each item with the
            ' serial as its key.
            Dim ser As String = lvSerials.SelectedItems.Item(0).Key.ToString
            Dim split = ser.Split("-"c)
            If split.Length = 5 Then
                If split(0) = Protection.w.ProgrammID.ToString Then
                    ' Part 3 is one license-type character followed by the version, so it needs at
                    ' least two characters before the version can be compared. For example, "5123"
                    ' with Programmversion 123 passes.
                    If split(3).Length > 1 Then
                        If split(3).Substring(1, split(3).Length - 1) = Protection.w.Programmversion.ToString Then
                            Seriennummer = ser
                            Me.DialogResult = DialogResult.OK
                            ' Hiding rather than disposing keeps the form alive, so the caller can
                            ' read Seriennummer after the dialog returns.
                            Me.Hide()
                            Return
                        End If 'Programmversion
                    End If 'Länge <1
                End If 'ProgrammID
            End If 'LengthSerial <> 5
            ' Reached for every selected serial that fails any of the checks above, including
            ' serials listed while uchkOnlyCurrent is unchecked.
            MessageBox.Show("Die ausgewählte Seriennummer ist nicht für das aktuelle Programm!" & vbCrLf & "Bitte wählen Sie eine gültige Seriennummer aus!", "Falsche Seriennummer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


    Private Sub btnDesktop_Click(sender As Object, e As EventArgs) Handles btnDesktop.Click
        Dim d As New OpenFileDialog
        d.CheckFileExists = True
        d.CheckPathExists = True
        ' Always starts on the desktop, whereas btnFolder starts in the folder of the current file
        ' when that folder exists.
        d.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
        d.Filter = "Seriennummern-Datei (*.txt)|*.txt|Alle Dateien (*.*)|*.*"
        d.FilterIndex = 0
        d.Multiselect = False
        d.RestoreDirectory = True
        d.Title = "Bitte wählen Sie eine gültige Seriennummern-Datei aus"
        If d.ShowDialog(Me) = DialogResult.OK Then
            Functions.CompactPathToControl(My.Computer.FileSystem.GetParentPath(d.FileName), lblFilePath, True)
            Functions.CompactPathToControl(My.Computer.FileSystem.GetName(d.FileName), lblFileName, True)
            ' A newly chosen file is not saved automatically; the button lets the user store it as
            ' the default path.
            btnPfadMerken.Visible = True
            LoadSerials()
        End If
        d = Nothing
    End Sub

    Private Sub btnFolder_Click(sender As Object, e As EventArgs) Handles btnFolder.Click
        Dim d As New OpenFileDialog
        d.CheckFileExists = True
        d.CheckPathExists = True
        If Not lblFilePath.Tag Is Nothing AndAlso lblFilePath.Tag.ToString <> "" AndAlso My.Computer.FileSystem.DirectoryExists(lblFilePath.Tag.ToString) Then
            d.InitialDirectory = lblFilePath.Tag.ToString
        Else
            d.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
        End If
        d.Filter = "Seriennummern-Datei (*.txt)|*.txt|Alle Dateien (*.*)|*.*"
        d.FilterIndex = 0
        d.Multiselect = False
        d.RestoreDirectory = True
        d.Title = "Bitte wählen Sie eine gültige Seriennummern-Datei aus"
        If d.ShowDialog(Me) = DialogResult.OK Then
            Functions.CompactPathToControl(My.Computer.FileSystem.GetParentPath(d.FileName), lblFilePath, True)
            Functions.CompactPathToControl(My.Computer.FileSystem.GetName(d.FileName), lblFileName, True)
            btnPfadMerken.Visible = True
            LoadSerials()
        End If
        d = Nothing
    End Sub

    Private Sub lblFilePath_Click(sender As Object, e As EventArgs) Handles lblFilePath.Click
        If lblFilePath.Tag Is Nothing Then Return
        ' Quotes are stripped from the path so that it cannot break the quoted argument; Explorer
        ' opens with that folder selected.
        Shell("explorer.exe /e, /select,  """ & lblFilePath.Tag.ToString.Replace("""", "") & """", AppWinStyle.NormalFocus)
    End Sub

    Private Sub SerNrAuswahl_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' A stored path that no longer exists is treated the same as no stored path.
        If SerialFilePath <> "" AndAlso My.Computer.FileSystem.FileExists(SerialFilePath) Then
            Functions.CompactPathToControl(My.Computer.FileSystem.GetParentPath(SerialFilePath), lblFilePath, True)
            Functions.CompactPathToControl(My.Computer.FileSystem.GetName(SerialFilePath), lblFileName, True)
            LoadSerials()
        Else
            lblFilePath.Text = ""
            lblFileName.Text = ""
            ShowHideSerialHinweis(True)
        End If
    End Sub

    Private Sub ShowHideSerialHinweis(ByVal show As Boolean)
        ' The panel takes the group box's size and position so that it exactly covers the serial
        ' list while shown.
        pnlSerialHinweis.Size = grpSerials.Size
        pnlSerialHinweis.Location = grpSerials.Location
        pnlSerialHinweis.Visible = show
    End Sub

    Private Sub btnPfadMerken_Click(sender As Object, e As EventArgs) Handles btnPfadMerken.Click
        ' Only a directory that is present and not empty is accepted; the combined path becomes
        ' the value read on the next Load.
        If Not lblFilePath.Tag Is Nothing AndAlso lblFilePath.Tag.ToString <> "" AndAlso lblFileName.Tag.ToString <> "" Then
            Dim file As String = My.Computer.FileSystem.CombinePath(lblFilePath.Tag.ToString, lblFileName.Tag.ToString)
            SerialFilePath = file
            btnPfadMerken.Visible = False
        End If
    End Sub

    Private Sub uchkOnlyCurrent_CheckedChanged(sender As Object, e As EventArgs) Handles uchkOnlyCurrent.CheckedChanged
        ' Switching the filter rebuilds the list from the file, which clears any current
        ' selection.
        If Not FillMode Then LoadSerials()
    End Sub

    Private Sub LoadSerials()
        ' When the file is missing, the list, the info text and the hint panel are all left as
        ' they were.
        If My.Computer.FileSystem.FileExists(FileName) Then
            Dim f As New IniFile(FileName)
            lvSerials.Items.Clear()
            ' Every key in every section is a candidate, and its trimmed value is the serial. A
            ' missing value becomes "", which splits into one part and is skipped.
            For Each sec As Section In f.Sections
                For Each iniKey As Key In sec.Keys
                    Dim val As String = ""
                    If iniKey.Value IsNot Nothing Then
                        val = iniKey.Value.ToString.Trim
                    End If
                    Dim ser = val.Split("-"c)
                    If uchkOnlyCurrent.Checked Then
                        If ser.Length = 5 Then
                            If ser(0) = Protection.w.ProgrammID.ToString Then
                                If ser(3).Length > 1 Then
                                    If ser(3).Substring(1, ser(3).Length - 1) = Protection.w.Programmversion.ToString Then
                                        Dim row As String = sec.Name 'ID
                                        ' Version display: the characters after the type digit,
                                        ' with a dot before the last one. "5123" gives "12" and
                                        ' "3", shown as "12.3"; "51" gives ".1".
                                        Dim col0 As String = String.Format("{0}.{1}", ser(3).Substring(1, ser(3).Length - 2), ser(3).Substring(ser(3).Length - 1, 1)) 'Version
                                        Dim col1 As String = "" 'Art
                                        Dim col2 As String = ser(0) 'Programm-ID

                                        ' The first character of part 3 selects the license type
                                        ' text; any other character shows "(nicht ermittelt)".
                                        Select Case ser(3).Substring(0, 1)
                                            Case "2"
                                                col1 = "(Lokale-Dongle-Lizenz)"
                                            Case "5"
                                                col1 = "(System-Dongle-Lizenz)"
                                            Case "6"
                                                col1 = "(Festplatten-Dongle-Lizenz)"
                                            Case "8"
                                                col1 = "(Netz-Dongle-Lizenz)"
                                            Case Else
                                                col1 = "(nicht ermittelt)"
                                        End Select

                                        ' The serial text is the item key, and the section name is
                                        ' stored as the item value.
                                        Dim newLVItem As UltraListViewItem = New UltraListViewItem(val)
                                        newLVItem.Value = row
                                        lvSerials.Items.Add(newLVItem)
                                        lvSerials.Items(newLVItem.Key).SubItems(0).Value = col0
                                        lvSerials.Items(newLVItem.Key).SubItems(1).Value = col1
                                        lvSerials.Items(newLVItem.Key).SubItems(2).Value = val
                                        ' The program ID is stored as an integer so that the
                                        ' column sorts numerically; CInt expects part 0 to be
                                        ' numeric.
                                        lvSerials.Items(newLVItem.Key).SubItems(3).Value = CInt(col2)

                                    End If 'Programmversion
                                End If 'Länge <1
                            End If 'ProgrammID
                        End If 'LengthSerial <> 5
                    Else
                        ' Without the filter, only the shape is checked, so serials for other
                        ' programs or versions are listed but still rejected on accept.
                        If ser.Length = 5 AndAlso ser(3).Length > 1 Then
                            Dim row As String = sec.Name 'ID
                            Dim col0 As String = String.Format("{0}.{1}", ser(3).Substring(1, ser(3).Length - 2), ser(3).Substring(ser(3).Length - 1, 1)) 'Version
                            Dim col1 As String = "" 'Art
                            Dim col2 As String = ser(0) 'Programm-ID

                            Select Case ser(3).Substring(0, 1)
                                Case "2"
                                    col1 = "(Lokale-Dongle-Lizenz)"
                                Case "5"
                                    col1 = "(System-Dongle-Lizenz)"
                                Case "6"
                                    col1 = "(Festplatten-Dongle-Lizenz)"
                                Case "8"
                                    col1 = "(Netz-Dongle-Lizenz)"
                                Case Else
                                    col1 = "(nicht ermittelt)"
                            End Select

                            Dim newLVItem As UltraListViewItem = New UltraListViewItem(val)
                            newLVItem.Value = row
                            lvSerials.Items.Add(newLVItem)
                            lvSerials.Items(newLVItem.Key).SubItems(0).Value = col0
                            lvSerials.Items(newLVItem.Key).SubItems(1).Value = col1
                            lvSerials.Items(newLVItem.Key).SubItems(2).Value = val
                            lvSerials.Items(newLVItem.Key).SubItems(3).Value = CInt(col2)
                        End If
                    End If
                Next
            Next
            ' The sort on the program ID column is set after all items are added.
            lvSerials.SubItemColumns(3).Sorting = CType(1, Sorting)
            Select Case True
                Case lvSerials.Items.Count = 0
                    lblInfo.Text = "In dieser Datei ist keine Seriennummer für dieses Produkt enthalten"
                Case lvSerials.Items.Count = 1
                    lblInfo.Text = ""
                    ' A single match is preselected so the user can accept it directly.
                    lvSerials.SelectedItems.Add(lvSerials.Items(0))
                Case lvSerials.Items.Count > 1
                    lblInfo.Text = "Bitte selektieren Sie die zu verwenden Serien Nr."
            End Select


            ' The hint panel is hidden once any existing file has been read, even when it yielded
            ' no serials.
            ShowHideSerialHinweis(False)
        End If

    End Sub
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        FillMode = False
    End Sub

    Private Sub lvSerials_ItemSelectionChanged(sender As Object, e As Infragistics.Win.UltraWinListView.ItemSelectionChangedEventArgs) Handles lvSerials.ItemSelectionChanged
        ' Keeps the accept button enabled only while an item is selected.
        btnÜbernehmen.Enabled = (lvSerials.SelectedItems.Count > 0)
    End Sub

End Class
