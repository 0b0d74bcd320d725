' Appends one line per error to a monthly text file under the user's application data folder,
' using one shared instance that the shared constructor prepares. The shared constructor fills
' that instance's version, folder path and logging flag from the entry assembly before any call.
' Each WriteException overload checks the flag and lets CheckErrorLogFile create the folder. It
' then joins " || "-separated fields in a StringBuilder and appends them with File.AppendAllText,
' swallowing any write error. Instances made through the public constructor keep Logging False and
' write nothing.
Imports Licensing
Imports System.IO
Imports System.Text

Namespace Global.Lorvator.IO

    ''' <summary>
    ''' Schreibt die Fehler, die beim Aufruf der Software entstehen in eine Datei, um die Fehleranalyse zu vereinfachen.
    ''' Der Pfad ist: &lt;AppData&gt;\Lorvator\&lt;Anwendungsname&gt;\ErrorLog
    ''' </summary>
    Public NotInheritable Class ErrorLogger

#Region "Variablen"

        Private Const separator As String = " || "
        Private Const versionFormat As String = "{0}.{1}.{2}.{3}"
        Private Const dbExceptionFormat As String = "{0} || {1}"
        Private Const noException As String =
            "Keine ExceptionMessage"
        Private Const noTrace As String =
            "Kein ExceptionStackTrace"
        Private Const noErrorCode As String =
            "Kein Fehlercode"
        Private Const noExceptionNoStack As String =
            "Keine ExceptionMessage || Kein ExceptionStackTrace"
        ''' <summary>
        ''' The field initializer creates this object before the shared constructor body runs, so
        ''' that constructor can fill the object's fields through Instance.
        ''' </summary>
        Private Shared ReadOnly _Instance As New ErrorLogger

        Private Logging As Boolean = False
        Private LogFilePath As String
        Private version As Version

#End Region

#Region "Properties"

        ''' <summary>
        ''' Wird auf jeden Fall ein vollständiger Dateipfad zurückgegeben.
        ''' </summary>
        Private ReadOnly Property CompleteFilePath() As String
            Get

                ' The path is recomputed from the current clock on every access, so each month
                ' starts a new file. The month is not zero padded, so for March the name ends in
                ' _3.glel.
                Return String.Format("{0}\{1}", LogFilePath, String.Format("ErrorLog_{0}_{1}.glel", DateTime.Now.Year, DateTime.Now.Month))

            End Get
        End Property

#End Region

#Region "Konstruktoren"

        ''' <summary>
        ''' Dieser Konstruktor wird genau einmal aufgerufen.
        ''' </summary>
        Shared Sub New()

            Dim currAssembly As System.Reflection.Assembly
            currAssembly = System.Reflection.Assembly.GetEntryAssembly

            Dim AppName As String = String.Empty
            ' GetEntryAssembly can return Nothing when there is no managed entry point. The
            ' resulting exception lands in the Catch, which uses an empty Version (logged later as
            ' 0.0.-1.-1) and the name ErrorLogger.
            Try
                Instance.version = currAssembly.GetName.Version
                AppName = currAssembly.GetName.Name
            Catch
                Instance.version = New Version
                AppName = "ErrorLogger"
            End Try

            ' Gives <AppDataPath>\Lorvator\<AppName>\ErrorLog; the folder itself is only created
            ' later, by CheckErrorLogFile.
            Instance.LogFilePath = Path.Combine(SpecialFolders.LocalUserFolders.AppDataPath(), String.Format("Lorvator\{0}\ErrorLog", AppName))
            Instance.Logging = True

        End Sub

        ''' <summary>
        ''' Leaves Logging False and LogFilePath empty, so objects made here return from both
        ''' WriteException overloads without writing; only Instance is configured.
        ''' </summary>
        Public Sub New()

        End Sub

#End Region

#Region "Methoden"

        Public Overloads Sub WriteException(ByVal pSourceForm As String, ByVal pSourceFunction As String, ByVal pException As Exception)
            ' Both checks run before any formatting, so a disabled log or a folder that cannot be
            ' created costs nothing.
            If Not Me.Logging Then Exit Sub
            If Not Me.CheckErrorLogFile() Then Exit Sub

            Dim sb As New StringBuilder()
            sb.Append(DateTime.Now.ToString())
            sb.Append(separator)
            sb.Append(String.Format(versionFormat,
                                    Me.version.Major,
                                    Me.version.Minor,
                                    Me.version.Build,
                                    Me.version.Revision))
            sb.Append(separator)
            sb.Append(pSourceForm)
            sb.Append(separator)
            sb.Append(pSourceFunction)
            sb.Append(separator)

            ' A Nothing exception still produces a line, with one placeholder standing for both
            ' message and stack trace. The column count therefore matches the other branch, apart
            ' from the optional database fields.
            If Not pException Is Nothing Then
                sb.Append(GetCompleteMessage(pException))
                sb.Append(separator)
                sb.Append(If(pException.StackTrace Is Nothing, noTrace, pException.StackTrace))
                sb.Append(separator)
                ' OleDb errors add two fields, the SQLState and Source of the first error only, or
                ' a placeholder when the Errors collection is empty.
                If TypeOf pException Is System.Data.OleDb.OleDbException Then
                    Dim oleDbEx As System.Data.OleDb.OleDbException = DirectCast(pException, System.Data.OleDb.OleDbException)
                    sb.Append(If(oleDbEx.Errors.Count > 0,
                                    String.Format(dbExceptionFormat, oleDbEx.Errors(0).SQLState, oleDbEx.Errors(0).Source),
                                    noErrorCode))
                    sb.Append(separator)
                End If
            Else
                sb.Append(noExceptionNoStack)
                sb.Append(separator)
            End If

            Try
                ' The line break comes after the trailing separator. Multi-line messages from
                ' GetCompleteMessage and stack traces still spread one entry over several lines of
                ' the file.
                sb.AppendLine()
                File.AppendAllText(Me.CompleteFilePath, sb.ToString())
            Catch
                ' Fehler können nicht protokolliert werden, daher auch nicht Abfangen
            End Try
        End Sub

        ''' <summary>
        ''' Gibt die vollständige Nachricht der Exception zurück
        ''' </summary>
        Private Function GetCompleteMessage(ByVal ex As Exception) As String

            If ex Is Nothing Then
                Return String.Empty
            Else
                If ex.InnerException Is Nothing Then
                    Return ex.Message
                Else
                    ' Writes the outer message, then each inner message on its own line, innermost
                    ' last. For example, A wrapping B wrapping C gives A, B and C on three lines
                    ' plus a trailing newline.
                    Dim strMessage As New System.Text.StringBuilder(ex.Message & System.Environment.NewLine)

                    Dim inEx As Exception = ex.InnerException
                    While Not inEx Is Nothing
                        strMessage.AppendLine(inEx.Message)
                        inEx = inEx.InnerException
                    End While

                    Return strMessage.ToString
                End If
            End If

        End Function

        ''' <summary>
        ''' Schreibt den Fehler in eine Textdatei.
        ''' </summary>
        Public Overloads Sub WriteException(ByVal version As Version, ByVal pSourceForm As String, ByVal SourceFunction As String, ByVal ExceptionMessage As String, ByVal ExceptionStackTrace As String)

            ' Unlike the other overload, the version comes from the caller and the message and
            ' trace are plain strings. Blank or whitespace-only values become placeholders, and no
            ' separator follows the last field.
            If Not Me.Logging Then
                Exit Sub
            End If

            If Not CheckErrorLogFile() Then
                Exit Sub
            End If

            Dim sb As New System.Text.StringBuilder()
            Dim strVersion As String = String.Format(versionFormat,
                                                version.Major,
                                                version.Minor,
                                                version.Build,
                                                version.Revision)
            sb.Append(DateTime.Now.ToString)
            sb.Append(separator)
            sb.Append(strVersion)
            sb.Append(separator)
            sb.Append(pSourceForm)
            sb.Append(separator)
            sb.Append(SourceFunction)
            sb.Append(separator)
            sb.Append(If(String.IsNullOrWhiteSpace(ExceptionMessage), noException, ExceptionMessage))
            sb.Append(separator)
            sb.Append(If(String.IsNullOrWhiteSpace(ExceptionStackTrace), noTrace, ExceptionStackTrace))
            sb.AppendLine()

            Try
                File.AppendAllText(CompleteFilePath, sb.ToString)
            Catch
                'Ist ok - Fehler wird nicht extra abgefangen
            End Try

        End Sub

        ''' <summary>
        ''' Überprüfung, ob die ExceptionLogfile für die aktuellen Monat existiert.
        ''' Wenn sie nicht existiert, wird das Verzeichnis angelegt.
        ''' </summary>
        ''' <returns>Wenn keine Erstellung möglich war False, andernfalls True.</returns>
        Private Function CheckErrorLogFile() As Boolean

            ' Only the folder is created here; File.AppendAllText creates the file on the first
            ' write. CreateDirectory does nothing for a folder that already exists, so a missing
            ' file in an existing folder still returns True.
            If Not File.Exists(CompleteFilePath) Then
                Try
                    Directory.CreateDirectory(LogFilePath)
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            Else 'Datei existiert
                Return True
            End If

        End Function

#End Region

        ''' <summary>
        ''' Returns the instance set up by the shared constructor; only this instance has logging
        ''' switched on.
        ''' </summary>
        Public Shared ReadOnly Property Instance As ErrorLogger
            Get
                Return _Instance
            End Get
        End Property

    End Class
End Namespace
