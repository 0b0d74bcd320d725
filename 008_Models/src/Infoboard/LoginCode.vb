' Stores one login code string tied to an employment, with an active flag and enum-typed Type and
' ValidArea.
Namespace Infoboard
    Public Class LoginCode
        Public Property LoginCodeUID As Guid
        Public Property EmploymentUID As Guid
        Public Property Code As String
        Public Property IsActive As Boolean
        Public Property Type As HumanResourcesEnums.LoginCodeArt
        Public Property ValidArea As HumanResourcesEnums.LoginCodeGültigkeitsbereiche
    End Class
End Namespace
