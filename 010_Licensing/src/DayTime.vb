Imports System.Net.Sockets
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Reads internet time from servers on TCP port 13 and compares it with the system clock.
''' </summary>
Public Class DayTime

#Region "Variablen"

    ' Das Time-Objekt vom NTP-Server (network time protocol)
    ' kommt als normaler TCP/IP-Stream
    Private Const THRESHOLD_SECONDS As Integer = 15
    ''' <summary>
    ''' UTC system time taken just before a server reply is read; WindowsClockIncorrect measures
    ''' against it.
    ''' </summary>
    Public Shared LastSysTime As DateTime

    ''' <summary>
    ''' The field order and the 16-bit width must match the Win32 SYSTEMTIME layout that the
    ''' kernel32 calls fill and read by reference.
    ''' </summary>
    Public Structure SYSTEMTIME
        Public wYear As Short
        Public wMonth As Short
        Public wDayOfWeek As Short
        Public wDay As Short
        Public wHour As Short
        Public wMinute As Short
        Public wSecond As Short
        Public wMilliseconds As Short
    End Structure

    Private Declare Function GetSystemTime Lib "kernel32.dll" (ByRef stru As SYSTEMTIME) As Integer
    Private Declare Function SetSystemTime Lib "kernel32.dll" (ByRef stru As SYSTEMTIME) As Integer

#End Region

#Region "Funktionen"

    Private Shared Servers As String() = My.Settings.TimeServers.Split(","c)
    Public Shared LastHost As String = String.Empty 'Wird für die Fehleranalyse genutzt, WO genau er die falsche Zeit angezeigt hat

    ''' <summary>
    ''' Queries every server in parallel and takes the first task to finish within 1000 ms; the
    ''' remaining tasks keep running after the return. Falls back to DateTime.UtcNow on timeout, on
    ''' a Nothing result or on any exception.
    ''' </summary>
    Public Shared Function GetTime() As DateTime
        Try
            'create all the tasks.
            Dim tasks As Task(Of DateTime)() = New Task(Of DateTime)(Servers.GetUpperBound(0)) {}
            Dim I As Integer = 0
            For Each host As String In Servers
                ' Each For Each iteration gets its own host variable, so every task queries its
                ' own server.
                tasks(I) = System.Threading.Tasks.Task(Of DateTime).Factory.StartNew(Function() GetNISTTime(host))
                I += 1
            Next
            'wait for the first completed task or timeout
            Dim finished As Integer = Task.WaitAny(tasks, 1000)
            Dim result As DateTime
            If finished < 0 Then
                result = DateTime.UtcNow 'Windows Zeit verwenden
            Else
                ' If that task failed, Result rethrows its exception wrapped in an
                ' AggregateException, and the Catch below handles it.
                result = tasks(finished).Result
            End If
            'Keine gültige Zeit erhalten -> Windows Zeit verwenden
            If result = Nothing Then
                result = DateTime.UtcNow
            End If
            Return result
        Catch ex As Exception
            Return DateTime.UtcNow 'Windows Zeit verwenden
        End Try
    End Function

    Public Shared Function SecondsDifference(ByVal dt1 As DateTime, ByVal dt2 As DateTime) As Integer
        Dim ts As TimeSpan = dt1.Subtract(dt2)
        ' Combines days, hours, minutes and seconds: 1 h 2 min 3 s gives 3723, 1 day 3 s gives
        ' 86403. The result is negative when dt1 is earlier.
        Return ts.Seconds + (ts.Minutes * 60) + (ts.Hours * 3600) + (ts.Days * 86400)
    End Function


    ''' <summary>
    ''' Überprüfung, ob die Uhrzeit der Anwendung mit der Uhrzeit des Rechners übereinstimmt.
    ''' </summary>
    ''' <returns>True = Uhrzeit inkorrekt</returns>
    Public Shared Function WindowsClockIncorrect() As Boolean

        ' True when the two times differ by more than 15 seconds either way; 16 s gives True, 15 s
        ' gives False.
        WindowsClockIncorrect = Math.Abs(SecondsDifference(GetTime(), LastSysTime)) > THRESHOLD_SECONDS

    End Function

    Private Shared Function GetNISTTime(ByVal host As String) As DateTime

        Dim ret As String
        Dim datekeeping As String
        Dim j, yy, mm, dd As Integer
        Dim hh, mn, ss As Integer

        Try
            If My.Computer.Network.IsAvailable Then
                If (My.Computer.Network.Ping(host, 100)) Then

                    ' Verwende Standard-Uhrzeit
                    Dim client As TcpClient

                    Try
                        'time.nist.gov (129.6.15.28 com.1 129.6.15.29 com.2 132.163.4.101 bldrdoc.gov 132.163.4.102 bldrdoc.com.2444 132.163.4.103)
                        client = New TcpClient(host, 13)

                        ' a super-short timeout.   NIST resets
                        ' as soon as a client connects
                        ' nicely asking for the time ;)


                        client.ReceiveTimeout = 500
                        client.SendTimeout = 500

                        ' read results.  the NIST server disconnects
                        ' immediately after sending the time.
                        Using reader = New StreamReader(client.GetStream())

                            ' Taken right before reading, so both times refer to about the same
                            ' moment.
                            LastSysTime = DateTime.UtcNow

                            ret = reader.ReadToEnd()
                        End Using
                    Catch ex As Exception
                        Return Nothing
                    End Try

                Else
                    Return DateTime.Now

                End If
            Else
                Return DateTime.Now
            End If

        Catch exsock As SocketException
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try

        ' The minimum length of 47 keeps the substrings checked below inside the reply.
        If (String.IsNullOrEmpty(ret.Trim)) OrElse (ret.Length < 47) Then
            Return Nothing
        End If

        'Prüfen, ob Nist.gov ausreichend ist
        Try
            If ret.Substring(38, 9) <> "UTC(NIST)" Then
                Return Nothing 'LEER: Nicht anzeigen
            End If

            'Prüfen, ob NIST die Meldung für den heutigen Tag ausgibt und keine Meldung von gestern anzeigt
            If ret.Substring(30, 1) <> "0" Then
                Return Nothing
            End If
        Catch
            Return Nothing
        End Try

        ' The five-digit count at offset 1 selects the century: above 51544, 2000 is added to the
        ' two-digit year, otherwise 1900. Counts below 15020 are rejected.
        datekeeping = ret.Substring(1, 5)
        j = Integer.Parse(datekeeping)

        ' Integer.Parse and the DateTime constructor throw on malformed fields, and that exception
        ' reaches GetTime through the task.
        yy = Integer.Parse(ret.Substring(7, 2)) ' year
        mm = Integer.Parse(ret.Substring(10, 2)) ' month
        dd = Integer.Parse(ret.Substring(13, 2)) ' day
        hh = Integer.Parse(ret.Substring(16, 2)) ' hour
        mn = Integer.Parse(ret.Substring(19, 2)) ' minute
        ss = Integer.Parse(ret.Substring(22, 2)) ' second

        If j < 15020 Then
            Return Nothing
        End If

        If j > 51544 Then
            yy += 2000
        Else
            yy += 1900
        End If

        Return New DateTime(yy, mm, dd, hh, mn, ss)

    End Function

    ''' <summary>
    ''' SetSystemTime reads the fields as UTC, so dt must be a UTC time.
    ''' </summary>
    Public Shared Sub SetWindowsClock(ByVal dt As DateTime)

        Dim SysTim As SYSTEMTIME = New SYSTEMTIME

        SysTim.wYear = dt.Year
        SysTim.wMonth = dt.Month
        SysTim.wDay = dt.Day
        SysTim.wDayOfWeek = dt.DayOfWeek

        SysTim.wHour = dt.Hour
        SysTim.wMinute = dt.Minute
        SysTim.wSecond = dt.Second
        SysTim.wMilliseconds = dt.Millisecond

        SetSystemTime(SysTim)

    End Sub

#End Region

End Class
