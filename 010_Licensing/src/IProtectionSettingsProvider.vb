''' <summary>
''' Where the host program keeps the licence settings: the serial number, the licence database
''' version, the update state and the activation data. The host program hands in its own.
''' </summary>
Public Interface IProtectionSettingsProvider
    Property Seriennummer As String
    Property LizenzDbVersion As Double
    Property LizenzUpdateStatus As Protection.ELizenzUpdateStatus
    Property AktivierungAC_Code As String
    Property AktivierungCheck As Integer
    Property AktivierungDongleNr As String
    Property AktivierungKD As Integer
    Property AktivierungNC_Code As String
    Property AktivierungNetz As Protection.EUserMode
    Property AktivierungProgID As Integer
    Property AktivierungVer As Integer
    Sub Save()
End Interface
