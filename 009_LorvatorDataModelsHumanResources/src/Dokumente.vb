' Holds a stored file as raw bytes in Dokument, together with its Verzeichnis and Dateiname and a
' Sichtbarkeitslevel. The file may be tied to one ADR_NotwendigeUnterlagen record and may be
' referenced by TaskDocs rows.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class Dokumente

#Region "Konstruktor"

    ''' <summary>
    ''' The empty TaskDocs set lets callers add links to a new document without a null check.
    ''' </summary>
    Public Sub New()
        Me.TaskDocs = New HashSet(Of TaskDocs)
    End Sub

#End Region

#Region "Properties"


    Public Property DokumentUID As Guid
    ''' <summary>
    ''' Nothing here means the document has no ADR_NotwendigeUnterlagen record.
    ''' </summary>
    Public Property NotwendigeUnterlageUID As Guid?


    Public Property Verzeichnis As String
    Public Property Dateiname As String

    Public Property Dokument As Byte()


    Public Property Sichtbarkeitslevel As Integer

#End Region


#Region "Navigation"

    Public Overridable Property ADR_NotwendigeUnterlagen As ADR_NotwendigeUnterlagen


    Public Overridable Property TaskDocs As ICollection(Of TaskDocs)


#End Region

End Class
