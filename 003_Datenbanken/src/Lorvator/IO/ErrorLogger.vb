' Appends exception details to a log file, one separator-joined entry per call, with a new file
' for each month. The shared constructor builds the single shared instance, reads version and name
' from the entry assembly, derives the log folder from them and turns logging on. WriteException
' first checks Logging, then uses CheckErrorLogFile to create the folder. It then builds the
' entry, with GetCompleteMessage for the inner-exception chain and OleDb error details where
' present. Any failure during the write is swallowed.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports Lorvator

Namespace Lorvator.IO
    Public NotInheritable Class ErrorLogger
        ''' <summary>
        ''' Put between every field of an entry; dbExceptionFormat repeats the same literal, so
        ''' SQLState and Source read as two separate fields.
        ''' </summary>
        Private Const separator As String = " || "
        Private Const versionFormat As String = "{0}.{1}.{2}.{3}"
        Private Const dbExceptionFormat As String = "{0} || {1}"

        Private Const noException As String = "Keine ExceptionMessage"
        Private Const noTrace As String = "Kein ExceptionStackTrace"
        Private Const noErrorCode As String = "Kein Fehlercode"
        Private Const noExceptionNoStack As String = "Keine ExceptionMessage || Kein ExceptionStackTrace"

        ' Der verwendete Error Logger
        Private Shared ReadOnly _Instance As ErrorLogger

        ''' <summary>
        ''' Only the shared constructor sets this to True; while it is False, WriteException writes
        ''' nothing.
        ''' </summary>
        Private Logging As Boolean = False

        Private LogFilePath As String

        Private version As System.Version

        Private ReadOnly Property CompleteFilePath() As String
            Get
                ' Recomputed on every access, so the file switches when the month changes; the
                ' month is not zero-padded, e.g. March gives ErrorLog_<year>_3.glel.
                Return String.Format("{0}\{1}", LogFilePath, String.Format("ErrorLog_{0}_{1}.glel", Date.Now.Year, Date.Now.Month))
            End Get
        End Property

        Public Shared ReadOnly Property Instance() As ErrorLogger
            Get
                Return _Instance
            End Get
        End Property

        ''' <summary>
        ''' Die Instanz erzeugen
        ''' </summary>
        Shared Sub New()
            _Instance = New ErrorLogger

            ' GetEntryAssembly can return Nothing (e.g. under an unmanaged host); GetName then
            ' throws, and the Catch falls back to version 0.0 and product "ErrorLogger".
            Dim thisAssembly As Assembly = Assembly.GetEntryAssembly
            Dim Product As String = String.Empty

            Try
                _Instance.version = thisAssembly.GetName().Version

                Product = thisAssembly.GetName().Name
            Catch
                _Instance.version = New System.Version()
                Product = "ErrorLogger"
            End Try

            ' The folder is <AppDataPath>\Lorvator\<product>\ErrorLog; with the fallback, the
            ' product part becomes ErrorLogger.
            _Instance.LogFilePath = Path.Combine(SpecialFolders.LocalUserFolders.AppDataPath(), String.Format("Lorvator\{0}\ErrorLog", Product))
            _Instance.Logging = True
        End Sub

        ''' <summary>
        ''' An instance made here keeps Logging False and has no path or version, so WriteException
        ''' on it writes nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Schreibt eine <see cref="Exception"/> in den jeweiligen LogFile
        ''' </summary>
        ''' <param name="pSourceForm">Die quellende Form</param>
        ''' <param name="pSourceFunction">Die quellende Funktion</param>
        ''' <param name="pException">Die Exception</param>
        ''' <remarks>Spezielle Behandlung von 
        ''' <see cref="OleDbException" /></remarks>
        Public Sub WriteException(ByVal pSourceForm As String,
                                    ByVal pSourceFunction As String,
                                    ByVal pException As Exception)

            ' Ist das Logging aktiv?
            If Me.Logging AndAlso Me.CheckErrorLogFile Then
                ' Entry layout: timestamp || version || form || function || message || stack ||
                ' [SQLState || source ||], then a line break.
                Dim sb As New StringBuilder

                sb.Append(Date.Now.ToString)
                sb.Append(separator)
                sb.Append(String.Format(versionFormat, version.Major, version.Minor, version.Build, version.Revision))
                sb.Append(separator)
                sb.Append(pSourceForm)
                sb.Append(separator)
                sb.Append(pSourceFunction)
                sb.Append(separator)

                ' Ist eine Exception übergeben
                If pException IsNot Nothing Then
                    ' When inner exceptions exist, the message spans several lines, so one entry
                    ' can occupy more than one line of the file.
                    sb.Append(GetCompleteMessage(pException))
                    sb.Append(separator)
                    sb.Append(If(pException.StackTrace Is Nothing, noTrace, pException.StackTrace))
                    sb.Append(separator)

                    If TypeOf (pException) Is OleDbException Then
                        Dim oleDbException As OleDbException = DirectCast(pException, OleDbException)
                        ' Only the first OleDb error is recorded; if the collection is empty, the
                        ' "no error code" text is written instead.
                        sb.Append(If(oleDbException.Errors.Count > 0, String.Format(dbExceptionFormat, oleDbException.Errors.Item(0).SQLState, oleDbException.Errors.Item(0).Source), noErrorCode))
                        sb.Append(separator)
                    End If
                Else
                    ' Es ist alles leer!
                    sb.Append(noExceptionNoStack)
                    sb.Append(separator)
                End If

                ' Abspeichern
                Try
                    sb.AppendLine()

                    ' AppendAllText creates the file if it is missing, so the folder created by
                    ' CheckErrorLogFile is all it needs.
                    File.AppendAllText(CompleteFilePath, sb.ToString)
                Catch
                    ' Ein Fehler wird ignoriert!
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Liefert die komplette Fehlermeldung aus der InnerException-Hierarchy
        ''' </summary>
        ''' <param name="ex">Die Exception</param>
        Private Function GetCompleteMessage(ByVal ex As Exception) As String
            If ex Is Nothing Then
                ' gibts leider nichts 
                Return String.Empty
            ElseIf ex.InnerException Is Nothing Then
                Return ex.Message
            Else
                ' Siehe Exception
                Dim ExceptionMessage As New StringBuilder(ex.Message + Environment.NewLine)
                Dim TempException As Exception = ex.InnerException

                ' The loop runs at least once, which is valid because InnerException was already
                ' found to be non-null. For outer "A" with inner "B", the result is "A" and "B" on
                ' separate lines, each followed by a line break.
                Do
                    ExceptionMessage.AppendLine(TempException.Message)
                    TempException = TempException.InnerException
                Loop Until TempException Is Nothing

                Return ExceptionMessage.ToString
            End If
        End Function

        ''' <summary>
        ''' Überprüft ob eine Datei für die ErrorLogs vorhanden ist (für den aktuellen Monat). Ansonsten wird das Verzeichnis dafür erstellt
        ''' </summary>
        ''' <remarks>Das benötigte Verzeichnis wird automatisch generiert.</remarks>
        Private Function CheckErrorLogFile() As Boolean
            ' Only the directory is created here, not the file. The result is False only when
            ' directory creation throws, which skips that single write.
            If Not File.Exists(Me.CompleteFilePath) Then
                ' Mal alles erstellen.
                Try
                    Directory.CreateDirectory(Me.LogFilePath)

                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End If

            Return True
        End Function
    End Class
End Namespace
