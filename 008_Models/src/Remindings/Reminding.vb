' Records one reminding for an employment, pointing at a linked item by type and identifier, with
' an optional IRemindable, a read flag and an optional reminder identifier.
Namespace Remindings
    Public Class Reminding
        Public Property RemindingUID As Guid
        Public Property EmploymentId As Guid
        Public Property EmploymentName As String
        Public Property LinkTyp As HumanResourcesEnums.NotificationLinkTyp
        Public Property LinkUID As Guid
        Public Property LinkItem As IRemindable
        Public Property RemindAt As Date
        Public Property RemindingLevel As HumanResourcesEnums.NotificationLevel
        Public Property IsRead As Boolean
        Public Property ReminderId As Guid?
    End Class
End Namespace
