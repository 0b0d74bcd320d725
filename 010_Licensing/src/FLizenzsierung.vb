Public Class FLizenzsierung
    Inherits Form
    Public Enum ELizenzstatus
        Lizenz_Unknown
        Lizenz_Ok
        Lizenz_Info
        Lizenz_Attention
        Lizenz_NoActivation
        Lizenz_KeineSeriennummer
    End Enum
    Public TabMain As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Public tabSerial, tabActivation, tabModule As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Public Sub New(Database As Datenbanken.DatenbankOleDb, forceShowing As Boolean, programId As Integer, lizenzDbPfad As String, lizenzStrukturVersion As Integer, daysUntilInfo As Integer, daysUntilWarning As Integer, settingsProvider As IProtectionSettingsProvider)
    End Sub
End Class
