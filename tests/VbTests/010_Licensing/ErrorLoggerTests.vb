Imports System.IO
Imports Lorvator.IO
Imports Xunit

Namespace LicensingTests
    Public Class ErrorLoggerTests
        <Fact>
        Public Sub AnEntryGoesIntoTheMonthsLogBelowAppData()
            ' The GUID makes the message unique, so the check matches this run's entry among
            ' earlier ones in the same monthly file.
            Dim message As String = $"Probe {Guid.NewGuid()}"
            ErrorLogger.Instance.WriteException("ErrorLoggerTests", "Probe", New InvalidOperationException(message, New IOException("innen")))

            Dim program As String = Reflection.Assembly.GetEntryAssembly().GetName().Name
            ' The month is written without a leading zero, so March gives ErrorLog_<year>_3.glel;
            ' the program folder is the entry assembly's name.
            Dim log As String = Path.Combine(SpecialFolders.LocalUserFolders.AppDataPath(), "Lorvator", program, "ErrorLog", $"ErrorLog_{Date.Now.Year}_{Date.Now.Month}.glel")
            Dim text As String = File.ReadAllText(log)
            Assert.Contains($" || ErrorLoggerTests || Probe || {message}", text)
            ' The inner exception's message lands in the same file.
            Assert.Contains("innen", text)
        End Sub
    End Class
End Namespace
