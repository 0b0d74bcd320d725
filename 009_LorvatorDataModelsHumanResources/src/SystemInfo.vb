' Describes one customer system by its SystemUID and attaches child collections of SQL servers,
' users, access entries, sync clients, folders and program assignments. Each child class shown
' carries its own SystemUID plus a SystemInfos reference back to this parent.
Imports GSM = HumanResourcesEnums.GlSysTypen

Public Class SystemInfo

    ''' <summary>
    ''' Every collection starts as an empty HashSet, so a new instance can take children without
    ''' null checks; adding the same object twice keeps one copy, since no shown child type
    ''' overrides Equals.
    ''' </summary>
    Public Sub New()
        Me.SystemSqlServer = New HashSet(Of SystemSqlServer)()
        Me.SystemUser = New HashSet(Of SystemUser)()
        Me.SystemZugänge = New HashSet(Of SystemZugang)()
        Me.SystemSyncClients = New HashSet(Of SystemSyncClient)()
        Me.SystemOrdner = New HashSet(Of SystemOrdner)
        Me.SystemProgramme = New HashSet(Of SystemProgramme)
    End Sub

    Public Property SystemUID As Guid
    Public Property StatusUID As Guid?
    Public Property Bezeichnung As String
    Public Property Start As Date?
    Public Property Ende As Date?
    Public Property GLSysId As String
    Public Property OS As Integer
    Public Property TerminalServerTyp As Integer
    Public Property Notiz As String
    Public Property KundeUID As Guid
    Public Property SystemInfoNotiz As String
    Public Property BetriebUID As Guid?
    Public Property Art As Integer
    Public Property SortId As Integer

    Public Overridable Property Kunden As Kunden
    Public Overridable Property SystemSqlServer As ICollection(Of SystemSqlServer)
    Public Overridable Property SystemUser As ICollection(Of SystemUser)
    Public Overridable Property SystemZugänge As ICollection(Of SystemZugang)
    Public Overridable Property SystemSyncClients As ICollection(Of SystemSyncClient)
    Public Overridable Property SystemOrdner As ICollection(Of SystemOrdner)

    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Kundenbetriebe As Kundenbetriebe

    Public Overridable Property SystemProgramme As ICollection(Of SystemProgramme)
End Class
