''' <summary>
''' The dongle number a drive stands for when a licence is bound to a hard disk instead of a
''' dongle, worked out as Protection.GetCalcedBoxes does it.
''' </summary>
Public NotInheritable Class Laufwerksnummern
    ''' <summary>
    ''' "high-low" from the hash of "VolumeSerialNumber|Size": its first three digits, then the
    ''' rest. Empty for a drive whose hash gives no such number.
    ''' </summary>
    Public Shared Function CalcDongleNummer(drive As Win32_LogicalDisk) As String
        Dim prID As Integer = Math.Abs(String.Format("{0}|{1}", drive.VolumeSerialNumber, drive.Size.ToString).GetHashCode)
        If prID <= 0 OrElse prID.ToString.Length <= 3 Then Return String.Empty
        Return $"{CInt(prID.ToString.Substring(0, 3))}-{CInt(prID.ToString.Substring(3))}"
    End Function
End Class
