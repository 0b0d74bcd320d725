' Shows an info dialog with the product version, the values read from Protection.w, and the
' program and database folders. It also offers shortcuts to the website, the mail client, a
' remote-support program and a license refresh. A constructor stores the database and the
' licensing settings in fields. The load handler fills the labels, and the click handlers use
' those stored values later. The database may be Nothing, and the load handler then shows a notice
' instead of a path.
Imports Licensing.MelsaTix.Functions

Public Class FInfoDialog

#Region "private Variablen"

   ''' <summary>
   ''' Stays Nothing when the caller has no open database; the load handler checks for this before
   ''' reading DatabasePath.
   ''' </summary>
   Private _Database As Datenbanken.DatenbankOleDb = Nothing
      Private Property Database() As Datenbanken.DatenbankOleDb
         Get
            Return _Database
         End Get
         Set(ByVal value As Datenbanken.DatenbankOleDb)
            _Database = value
         End Set
      End Property

#End Region

#Region "Ereignisse"

   Private Sub ulblWebsite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ulblWebsite.Click
      ' The label text itself is handed to the shell, so it must hold a complete URL that the
      ' system can open.
      Process.Start(ulblWebsite.Text)
   End Sub

   Private Sub ulblMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ulblMail.Click
      ' The mailto: prefix makes the shell open the default mail client with the label's address
      ' as recipient.
      Process.Start("mailto:" & ulblMail.Text)
   End Sub

   Private Sub utbnFernwartung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles utbnFernwartung.Click
      Dim path As String

      Try
         ' The support executable's location is fixed below the Program Files folder. If it is
         ' missing, Process.Start throws and the catch shows how to start the tool manually.
         path = Lorvator.IO.SpecialFolders.OtherWindowsFolders.ProgramFilesPath() & "\LorvaTor\LorvaTorSupport.exe"
         Process.Start(path)
      Catch ex As Exception
         MsgBox(ex.Message & System.Environment.NewLine & "Konnte die Fernwartung nicht automatisch starten. Bitte starten Sie die Fernwartung manuell unter ' Start -> Programme -> LorvaTor -> Support -> Fernwartung ' !")
      End Try
   End Sub

   Private Sub ubtnLizenzRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ubtnLizenzRefresh.Click
      ' Passes on the values saved by the constructor. Using disposes the licensing form once its
      ' modal ShowDialog returns.
      Using lizenzFrm As New FLizenzsierung(Database, False, _programId, _lizenzDbPath, _lizenzStrukturVersion, _daysUntilInfo, _daysUntilWarning, _settingsProvider)
         lizenzFrm.StartPosition = FormStartPosition.CenterParent
         lizenzFrm.ShowDialog(Me)
      End Using
   End Sub

   Private Sub lblDBPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDBPath.Click
      ' Tag is checked first because, with no database open, the load handler only sets the
      ' label's text.
      If lblDBPath.Tag IsNot Nothing Then
         ' The /select switch opens Explorer on the containing folder with the item highlighted.
         Shell("explorer.exe /e, /select,  " & lblDBPath.Tag.ToString(), AppWinStyle.NormalFocus)
      End If
   End Sub

   Private Sub lblProgrammPfad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblProgramPath.Click
      Shell("explorer.exe /e, /select,  " & lblProgramPath.Tag.ToString(), AppWinStyle.NormalFocus)
   End Sub

   Private Sub FInfoDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      Dim version As String = String.Format("{0}.{1}.{2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)

      lblAssembly.Text = String.Format("{0} {1}", My.Application.Info.ProductName, version)

      ulblSeriennummer.Text = Protection.w.Seriennummer
      ulblKundennummer.Text = Protection.w.Kundennummer.ToString
      ulblDonglenummer.Text = Protection.w.SerialText

      ' The returned label replaces the field, fitting the long startup path to the label's width.
      lblProgramPath = CompactPathToControl(Windows.Forms.Application.StartupPath, lblProgramPath, True)

      If Database Is Nothing Then
         lblDBPath.Text = "Keine Datenbank geöffnet!"
      Else
         lblDBPath = CompactPathToControl(Database.DatabasePath, lblDBPath, True)
      End If

   End Sub

#End Region

#Region "Konstruktor"

   Private _lizenzDbPath As String
   Private _lizenzStrukturVersion As Integer
   Private _programId As Integer

   Private _settingsProvider As IProtectionSettingsProvider

   Private _daysUntilInfo As Integer
   Private _daysUntilWarning As Integer

   ''' <summary>
   ''' Konstruktor zum erstellen des Dialogs Die Datenbank muss bereits geöffnet, oder < Nothing > sein
   ''' </summary>
   ''' <param name="Parent">das aufrufende Formular</param>
   ''' <param name="Database">DatenbankOleDb die Datenbank, oder Nothing</param>
   Public Sub New(ByVal Parent As Form, ByVal Database As Datenbanken.DatenbankOleDb, ByVal programId As Integer, ByVal lizenzDbPfad As String, ByVal lizenzDbStrukturVersion As Integer,
                  ByVal daysUntilInfo As Integer, ByVal daysUntilWarning As Integer, ByVal settingsProvider As IProtectionSettingsProvider)
      ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
      InitializeComponent()

      ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
      Me.Owner = Parent
      ' CenterParent places the dialog over its owner when it is shown with ShowDialog.
      Me.StartPosition = FormStartPosition.CenterParent
      Me.Database = Database
      _lizenzDbPath = lizenzDbPfad
      _lizenzStrukturVersion = lizenzDbStrukturVersion
      _programId = programId
      _daysUntilInfo = daysUntilInfo
      _daysUntilWarning = daysUntilWarning
      _settingsProvider = settingsProvider
   End Sub

   ''' <summary>
   ''' Konstruktor zum erstellen des Dialogs ohne Angabe der Info- und Warnfristen
   ''' </summary>
   ''' <param name="Parent">das aufrufende Formular</param>
   Public Sub New(ByVal Parent As IWin32Window, ByVal Database As Datenbanken.DatenbankOleDb, ByVal programId As Integer, ByVal lizenzDbPfad As String, ByVal lizenzDbStrukturVersion As Integer, ByVal settingsProvider As IProtectionSettingsProvider)
      ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
      InitializeComponent()

      ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
      Me.Owner = Parent
      ' Unlike the other constructor, this one leaves _daysUntilInfo and _daysUntilWarning at 0.
      ' The license refresh then passes those zeros on.
      Me.StartPosition = FormStartPosition.CenterParent
      Me.Database = Database
      _lizenzDbPath = lizenzDbPfad
      _lizenzStrukturVersion = lizenzDbStrukturVersion
      _programId = programId
      _settingsProvider = settingsProvider
   End Sub


#End Region

End Class
