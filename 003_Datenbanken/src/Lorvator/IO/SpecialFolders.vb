Imports Microsoft.Win32

Namespace Lorvator.IO
''' <summary>
''' Diese Klasse enthält Schlüssel für spezielle Ordnerpfade.
''' </summary>
Public NotInheritable Class SpecialFolders
    ''' <summary>
    ''' The outer class only groups the nested classes. All their members are Shared, so an instance
    ''' carries no state.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Diese Klasse enthält Schlüssel für spezielle Ordnerpfade im Schlüssel HKEY_CURRENT_USER.
    ''' </summary>
    Public NotInheritable Class LocalUserFolders


        ''' <summary>
        ''' Ruft den Pfad für Anwendungsdaten (Roaminganwendung) ab.
        ''' </summary>
        Public Shared Function AppDataPath() As String
            ' Every method in this class opens the key again on each call, so a changed registry
            ' value is picked up on the next call. A missing value gives Nothing, not a path; here,
            ' where the error log is kept, it gives the current user's application data folder.
            ' LocalAppDataPath, which the licence refresh reads, still gives the text "False". A
            ' missing key makes OpenSubKey return Nothing, and the call then throws
            ' NullReferenceException. If a value is stored as REG_EXPAND_SZ, GetValue returns it
            ' with environment variables already expanded.
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("AppData", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)).ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der Cookies ab.
        ''' </summary>
        Public Shared Function CookiesPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Cookies")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Desktop-Pfad ab.
        ''' </summary>
        Public Shared Function DesktopPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Desktop")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der Favoriten ab.
        ''' </summary>
        Public Shared Function FavoritesPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Favorites")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Nethood-Pfad ab.
        ''' </summary>
        Public Shared Function NetHoodPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("NetHood")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der Eigenen Dateien ab.
        ''' </summary>
        Public Shared Function PersonalPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Personal")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Druckumgebungspfad ab.
        ''' </summary>
        Public Shared Function PrintHoodPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("PrintHood")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der zuletzt verwendeten Dokumente ab.
        ''' </summary>
        Public Shared Function RecentPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Recent")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad des Senden-an-Ordners ab.
        ''' </summary>
        Public Shared Function SendToPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("SendTo")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Startmenü-Pfad ab.
        ''' </summary>
        Public Shared Function StartMenuPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Start Menu")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der Schablonen ab.
        ''' </summary>
        Public Shared Function TemplatesPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Templates")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad für den Programme-Ordner.
        ''' </summary>
        Public Shared Function ProgramsPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Programs")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Autostartpfad ab.
        ''' </summary>
        Public Shared Function StartupPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Startup")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der lokalen Einstellungen ab.
        ''' </summary>
        Public Shared Function LocalSettingsPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Local Settings")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad für lokale Anwendungsdaten (nicht Roaminganwendung) ab.
        ''' </summary>
        Public Shared Function LocalAppDataPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Local AppData", False).ToString
        End Function
        ''' <summary>
        ''' Ruft den Cache-Pfad ab.
        ''' </summary>
        Public Shared Function CachePath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Cache")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Verlaufspfad ab.
        ''' </summary>
        Public Shared Function HistoryPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("History")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad des Eigene-Bilder-Ordners ab.
        ''' </summary>
        Public Shared Function MyPicturesPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("My Pictures")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad des Schriftartenordners ab.
        ''' </summary>
        Public Shared Function FontsPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Fonts")?.ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad des Eigene-Musik-Ordners ab.
        ''' </summary>
        Public Shared Function MyMusicPath() As String
            Return Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("My Music")?.ToString
        End Function
    End Class
    ''' <summary>
    ''' Diese Klasse enthält Schlüssel im Schlüssel HKEY_USERS\.DEFAULT.
    ''' </summary>
    Public NotInheritable Class DefaultUserFolders
        ''' <summary>
        ''' Ruft den Pfad für Anwendungsdaten (Roaminganwendung) ab.
        ''' </summary>
        Public Shared Function AppDataPath() As String
            ' Unlike LocalUserFolders, a missing value is not handed on as Nothing here: GetValue
            ' returns Nothing, and ToString throws NullReferenceException. A missing key under
            ' HKEY_USERS fails the same way. Callers need to be ready for an exception here rather
            ' than a fallback text.
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("AppData").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der Cookies ab.
        ''' </summary>
        Public Shared Function CookiesPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Cookies").ToString
        End Function
        ''' <summary>
        ''' Ruft den Desktop-Pfad ab.
        ''' </summary>
        Public Shared Function DesktopPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Desktop").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der Favoriten ab.
        ''' </summary>
        Public Shared Function FavoritesPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Favorites").ToString
        End Function
        ''' <summary>
        ''' Ruft den Nethood-Pfad ab.
        ''' </summary>
        Public Shared Function NetHoodPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("NetHood").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der Eigenen Dateien ab.
        ''' </summary>
        Public Shared Function PersonalPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Personal").ToString
        End Function
        ''' <summary>
        ''' Ruft den Druckumgebungspfad ab.
        ''' </summary>
        Public Shared Function PrintHoodPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("PrintHood").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der zuletzt verwendeten Dokumente ab.
        ''' </summary>
        Public Shared Function RecentPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Recent").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad des Senden-an-Ordners ab.
        ''' </summary>
        Public Shared Function SendToPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("SendTo").ToString
        End Function
        ''' <summary>
        ''' Ruft den Startmenü-Pfad ab.
        ''' </summary>
        Public Shared Function StartMenuPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Start Menu").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der Schablonen ab.
        ''' </summary>
        Public Shared Function TemplatesPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Templates").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad für den Programme-Ordner.
        ''' </summary>
        Public Shared Function ProgramsPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Programs").ToString
        End Function
        ''' <summary>
        ''' Ruft den Autostartpfad ab.
        ''' </summary>
        Public Shared Function StartupPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Startup").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad der lokalen Einstellungen ab.
        ''' </summary>
        Public Shared Function LocalSettingsPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Local Settings").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad für lokale Anwendungsdaten (nicht Roaminganwendung) ab.
        ''' </summary>
        Public Shared Function LocalAppDataPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Local AppData").ToString
        End Function
        ''' <summary>
        ''' Ruft den Cache-Pfad ab.
        ''' </summary>
        Public Shared Function CachePath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Cache").ToString
        End Function
        ''' <summary>
        ''' Ruft den Verlaufspfad ab.
        ''' </summary>
        Public Shared Function HistoryPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("History").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad des Eigene-Bilder-Ordners ab.
        ''' </summary>
        Public Shared Function MyPicturesPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("My Pictures").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad des Schriftartenordners ab.
        ''' </summary>
        Public Shared Function FontsPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Fonts").ToString
        End Function
        ''' <summary>
        ''' Ruft den Pfad des Eigene-Musik-Ordners ab.
        ''' </summary>
        Public Shared Function MyMusicPath() As String
            Return Registry.Users.OpenSubKey(".DEFAULT\\Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("My Music").ToString
        End Function
    End Class
    ''' <summary>
    ''' Diese Klasse enthält Schlüssel im Schlüssel HKEY_LOCAL_MACHINE
    ''' </summary>
    Public NotInheritable Class CommonFolders

        ''' <summary>
        ''' Ruft den Common-Administrative-Tools-Pfad ab.
        ''' </summary>
        Public Shared Function CommonAdministrativeToolsPath() As String
            ' This class uses two sources. Most methods go through Environment.GetFolderPath,
            ' which returns an empty string when the folder does not exist. CommonFavoritesPath,
            ' CommonProgramsPath and PersonalPath read HKEY_LOCAL_MACHINE instead and throw
            ' NullReferenceException when the key is missing, the first two also when the value
            ' is. A caller of this class has to handle both an empty result and an exception.
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonAdminTools)
        End Function
        ''' <summary>
        ''' Ruft den Common-Appdata-Pfad ab.
        ''' </summary>
        Public Shared Function CommonAppDataPath() As String
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        End Function
        ''' <summary>
        ''' Ruft den Common-Desktop-Pfad ab.
        ''' </summary>
        Public Shared Function CommonDesktopPath() As String
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory)
        End Function
        ''' <summary>
        ''' Ruft den Common-Documents-Pfad ab.
        ''' </summary>
        Public Shared Function CommonDocumentsPath() As String
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
        End Function
        ''' <summary>
        ''' Ruft den Common-Favorites-Pfad ab.
        ''' </summary>
        Public Shared Function CommonFavoritesPath() As String
            ' Read from the registry, not through Environment.GetFolderPath. A missing "Common
            ' Favorites" value gives Nothing, and ToString throws.
            Return Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Common Favorites").ToString
        End Function
        ''' <summary>
        ''' Ruft den Common-Programs-Pfad ab.
        ''' </summary>
        Public Shared Function CommonProgramsPath() As String
            ' Read from the registry like CommonFavoritesPath, with the same exception when the
            ' value is missing.
            Return Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Common Programs").ToString
        End Function
        ''' <summary>
        ''' Ruft den Common-Startmenu-Pfad ab.
        ''' </summary>
        Public Shared Function CommonStartMenuPath() As String
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonStartMenu)
        End Function
        ''' <summary>
        ''' Ruft den Common-Autostart-Pfad ab.
        ''' </summary>
        Public Shared Function CommonStartupPath() As String
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonStartup)
        End Function
        ''' <summary>
        ''' Ruft den Common-Templates-Pfad ab.
        ''' </summary>
        Public Shared Function CommonTemplatesPath() As String
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonTemplates)
        End Function
        ''' <summary>
        ''' Ruft den Common-Musik-Pfad ab.
        ''' </summary>
        Public Shared Function CommonMusicPath() As String
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonMusic)
        End Function
        ''' <summary>
        ''' Ruft den Common-Bilder-Pfad ab.
        ''' </summary>
        Public Shared Function CommonPicturesPath() As String
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonPictures)
        End Function
        ''' <summary>
        ''' Ruft den Common-Video-Pfad ab.
        ''' </summary>
        Public Shared Function CommonVideoPath() As String
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonVideos)
        End Function
        ''' <summary>
        ''' Ruft den "Eigene Dateien"- Pfad ab.
        ''' </summary>
        Public Shared Function PersonalPath() As String
            ' Reads "Personal" below HKEY_LOCAL_MACHINE, which Windows normally does not keep
            ' there; without it the current user's documents folder is returned.
            Return Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Explorer\\Shell Folders", False).GetValue("Personal", Environment.GetFolderPath(Environment.SpecialFolder.Personal)).ToString
        End Function
    End Class
    ''' <summary>
    ''' Diese Klasse enthält weitere Windowsordner.
    ''' </summary>
    Public NotInheritable Class OtherWindowsFolders
        ''' <summary>
        ''' Ruft den Commonfiles-Pfad ab.
        ''' </summary>
        Public Shared Function GetCommonFilesPath() As String
            ' In a 32-bit process on 64-bit Windows, reads below HKEY_LOCAL_MACHINE\Software go to
            ' the 32-bit registry view. The directories returned by this class can therefore
            ' differ from what a 64-bit process reads. A missing value throws
            ' NullReferenceException.
            Return Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion", False).GetValue("CommonFilesDir").ToString
        End Function
        ''' <summary>
        ''' Ruft den Programme-Pfad ab.
        ''' </summary>
        Public Shared Function ProgramFilesPath() As String
            Return Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion", False).GetValue("ProgramFilesDir").ToString
        End Function
        ''' <summary>
        ''' Ruft den Media-Pfad ab.
        ''' </summary>
        Public Shared Function MediaPathPath() As String
            Return Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion", False).GetValue("MediaPath").ToString
        End Function
    End Class
    ''' <summary>
    ''' Diese Klasse enthält Windows Informationen unter HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public NotInheritable Class WindowsNTValues
        ''' <summary>
        ''' Ruft die Produktnamenswerte ab.
        ''' </summary>
        Public Shared Function GetProductNameValues() As String
            ' Reads the same "ProductName" value as WindowsProductName, so both methods always
            ' return identical text.
            Return Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", False).GetValue("ProductName").ToString
        End Function
        ''' <summary>
        ''' Ruft den Windows Produktnamen ab.
        ''' </summary>
        Public Shared Function WindowsProductName() As String
            ' Same value as GetProductNameValues.
            Return Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", False).GetValue("ProductName").ToString
        End Function
        ''' <summary>
        ''' Ruft die registrierte Organisation ab.
        ''' </summary>
        Public Shared Function RegisteredOrganization() As String
            Return Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", False).GetValue("RegisteredOrganization").ToString
        End Function
        ''' <summary>
        ''' Ruft den registrierten Besitzer ab.
        ''' </summary>
        Public Shared Function RegisteredOwner() As String
            Return Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", False).GetValue("RegisteredOwner").ToString
        End Function
        ''' <summary>
        ''' Ruft die aktuelle Windowsversion ab.
        ''' </summary>
        Public Shared Function CurrentVersion() As String
            ' The version is returned as stored text. Compare it only after parsing, because
            ' ordinal string comparison puts "6.3" after "10.0".
            Return Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", False).GetValue("CurrentVersion").ToString
        End Function
        ''' <summary>
        ''' Ruft die aktuelle Build Nummer ab.
        ''' </summary>
        Public Shared Function CurrentBuildNumber() As String
            ' The build number is text as well. As strings, "9600" sorts after "10240", so parse
            ' to a number before comparing.
            Return Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", False).GetValue("CurrentBuildNumber").ToString
        End Function
        ''' <summary>
        ''' Ruft den Systempfad ab.
        ''' </summary>
        Public Shared Function SystemRoot() As String
            ' This SystemRoot is read from the registry, independent of the SystemRoot environment
            ' variable of the running process.
            Return Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", False).GetValue("SystemRoot").ToString
        End Function
        ''' <summary>
        ''' Ruft die Subversionsnummer ab.
        ''' </summary>
        Public Shared Function SubVersionNumber() As String
            ' If this value does not exist, GetValue returns Nothing and ToString throws
            ' NullReferenceException. Callers that treat the value as optional need to catch that.
            Return Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", False).GetValue("SubVersionNumber").ToString
        End Function
        ''' <summary>
        ''' Ruft die CSDVersion ab.
        ''' </summary>
        Public Shared Function CSDVersion() As String
            ' Same rule as SubVersionNumber: an absent CSDVersion value throws
            ' NullReferenceException instead of returning an empty string.
            Return Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", False).GetValue("CSDVersion").ToString
        End Function
    End Class
End Class
End Namespace
