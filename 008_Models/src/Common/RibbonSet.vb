Namespace Common
''' <summary>
''' A ribbon layout stored as a setting, for a role and a user; Guid.Empty stands for all of them.
''' </summary>
Public Class RibbonSet
    Property RibbonSetUID As Guid
    Property SettingUID As Guid
    Property RoleUID As Guid
    Property UserUID As Guid
    Property Name As String
    Property SortId As Integer
End Class
End Namespace
