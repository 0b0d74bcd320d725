' Links one team to one project through required Guid keys and navigates to FST_Projekte and
' FST_Teams. It also holds a function text, an optional date range and three integer rights.
Partial Public Class ProjektTeams

#Region " Properties "

    Public Property ProjektTeamUID As Guid
    Public Property ProjektUID As Guid
    Public Property TeamUID As Guid
    Public Property Funktion As String
    Public Property Start As Date?
    Public Property Ende As Date?
    Public Property RechteLesen As Integer
    Public Property RechteLöschen As Integer
    Public Property RechteSchreiben As Integer

#End Region 'Properties

#Region " Navigations "

    Public Overridable Property FST_Projekte As FST_Projekte

    Public Overridable Property FST_Teams As FST_Teams

#End Region 'Navigations

End Class
