''' <summary>
''' Holds one login of a system with username, password and note; the IstAdmin, IstProgrammUser and
''' IstAutologonUser flags are separate booleans, so nothing here stops all being set.
''' </summary>
Public Class SystemUser

    Public Property UserUID As Guid
    Public Property SystemUID As Guid
    Public Property IstAdmin As Boolean
    Public Property Username As String
    Public Property Passwort As String
    Public Property Notiz As String

    Public Property IstProgrammUser As Boolean
    Public Property IstAutologonUser As Boolean

    Public Overridable Property SystemInfos As SystemInfo


End Class
