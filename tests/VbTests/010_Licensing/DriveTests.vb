Imports Licensing
Imports Xunit

Namespace LicensingTests
    Public Class DriveTests
        ''' <summary>
        ''' The drives of this machine through WMI, and the dongle number a disk licence binds to
        ''' (that the protection finds the same boxes is checked with the program modes).
        ''' </summary>
        <Fact>
        Public Sub EveryDriveOfThisMachineGetsItsDongleNumber()
            Dim drives As List(Of Win32_LogicalDisk) = WMI.GetAllManagementObjects(Of Win32_LogicalDisk)()
            Assert.NotEmpty(drives)
            Assert.Contains(drives, Function(d) Not String.IsNullOrEmpty(d.Name) AndAlso d.Size > 0UL)

            For Each drive In drives
                Dim nummer As String = Laufwerksnummern.CalcDongleNummer(drive)
                Dim hash As String = Math.Abs($"{drive.VolumeSerialNumber}|{drive.Size}".GetHashCode).ToString
                Assert.Equal($"{hash.Substring(0, 3)}-{CInt(hash.Substring(3))}", nummer)
                Assert.Equal(nummer, Laufwerksnummern.CalcDongleNummer(drive))
                Assert.Matches("^\d{3}-\d+$", nummer)
            Next
        End Sub
    End Class
End Namespace
