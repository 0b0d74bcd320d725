' Links one Dienstfahrten record to one ADR_Beschäftigungen record through FahrtUID and
' BeschäftigungUID, and stores its own Status and Notiz; Dienstfahrten keeps these rows in its
' DienstfahrtTeilnehmer collection.
Imports System.ComponentModel.DataAnnotations
Imports Lorvator.HumanResourcesEnums.VertragsEnum
Imports System.ComponentModel.DataAnnotations.Schema


Partial Public Class DienstfahrtTeilnehmer

#Region "Properties"

    Public Property TeilnehmerUID As Guid
    Public Property FahrtUID As Guid
    Public Property BeschäftigungUID As Guid

    Public Property Status As Integer
    Public Property Notiz As String

#End Region


#Region "Navigation"

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Dienstfahrten As Dienstfahrten
#End Region

End Class
