' Links one employment to one project through two required Guid keys and navigates to both. It
' also holds a function text, an optional Start and Ende date range and integer read, delete and
' write rights.
Partial Public Class ProjektMitglieder

#Region " Properties "

    Public Property ProjektMitgliedUID As Guid
    Public Property ProjektUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property Funktion As String
    Public Property Start As System.Nullable(Of Date)
    Public Property Ende As System.Nullable(Of Date)
    Public Property RechteLesen As Integer
    Public Property RechteLöschen As Integer
    Public Property RechteSchreiben As Integer

#End Region 'Properties

#Region " Navigations "

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property FST_Projekte As FST_Projekte

#End Region 'Navigations

End Class
