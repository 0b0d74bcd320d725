' Plain data holder for a program assigned to a system, with version, validity period, its base
' article and the display details of its state; no logic.
Imports System.Drawing

Namespace CustomerManagement
    Public Class SystemProgram

#Region "Properties"

        Public Property AssignmentUID As Guid
        Public Property SystemUID As Guid
        Public Property Note As String
        Public Property ValidFrom As DateTime?
        Public Property ValidTo As DateTime?
        Public Property Version As String

#Region "Base Article"

        Public Property ArticleUID As Guid
        Public Property ArticleName As String

#End Region

#Region "Customer System State"

        Public Property StateUID As Guid?
        Public Property StateColor As Integer
        ''' <summary>
        ''' Raw icon bytes; the class does no image conversion.
        ''' </summary>
        Public Property StateIcon As Byte()
        Public Property StateName As String
        Public Property StateShortname As String

#End Region

#End Region

    End Class
End Namespace
