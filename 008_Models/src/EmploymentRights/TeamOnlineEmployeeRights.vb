' Holds one flag per feature an employee may use, as plain Boolean properties that start False, so
' a new instance grants nothing. Attributes link some flags to others: Subright names, by string,
' the flag it sits under, and IsPreviewRight marks certain flags on their own.
Imports HumanResourcesEnums

Namespace EmploymentRights

    Public Class TeamOnlineEmployeeRights

        Public Property AllowAbsences As Boolean
        Public Property AllowEvents As Boolean
        Public Property AllowMeetings As Boolean
        Public Property AllowMessages As Boolean
        Public Property AllowNotes As Boolean
        Public Property AllowPlans As Boolean
        ''' <summary>
        ''' The only sub-flag in this class whose parent, AllowPlans, carries no IsPreviewRight
        ''' mark.
        ''' </summary>
        <Subright("AllowPlans")> Public Property AllowDepartmentPlan As Boolean
        Public Property AllowStartpage As Boolean
        Public Property AllowTasks As Boolean
        Public Property AllowTimeAccounts As Boolean
        Public Property AllowTimeClock As Boolean
        Public Property AllowWishes As Boolean
        Public Property AllowWorktimes As Boolean
        Public Property AllowCorrections As Boolean
        ''' <summary>
        ''' The Subright strings below must spell this property's name exactly. Because they are
        ''' plain text, renaming the property does not update them.
        ''' </summary>
        <IsPreviewRight> Public Property AllowFreeCommitments As Boolean
        <Subright("AllowFreeCommitments")> Public Property AllowSeeSwapCommitments As Boolean
        <Subright("AllowFreeCommitments")> Public Property AllowSeeFreeCommitments As Boolean
        <Subright("AllowFreeCommitments")> Public Property AllowCommitmentOffers As Boolean
        <Subright("AllowFreeCommitments")> Public Property AllowTakeOverFreeCommitmentsDirectly As Boolean
        ''' <summary>
        ''' AllowSwap heads three sub-flags, each still set independently as an ordinary property.
        ''' </summary>
        <IsPreviewRight> Public Property AllowSwap As Boolean
        <Subright("AllowSwap")> Public Property AllowReleaseCommitments As Boolean
        <Subright("AllowSwap")> Public Property AllowSwapOffers As Boolean
        <Subright("AllowSwap")> Public Property AllowFinishSwap As Boolean

        ''' <summary>
        ''' The seven posting and feed flags that follow all name AllowChat as their parent.
        ''' </summary>
        <IsPreviewRight> Public Property AllowChat As Boolean
        <Subright("AllowChat")> Public Property AllowPostingInOrganizationChat As Boolean
        <Subright("AllowChat")> Public Property AllowPostingInCompanyChat As Boolean
        <Subright("AllowChat")> Public Property AllowPostingInBusinessChat As Boolean
        <Subright("AllowChat")> Public Property AllowPostingInDepartmentChat As Boolean
        <Subright("AllowChat")> Public Property AllowPostingInTeamChat As Boolean
        <Subright("AllowChat")> Public Property AllowCommitmentPosts As Boolean
        <Subright("AllowChat")> Public Property AllowCreatingFeeds As Boolean
        ''' <summary>
        ''' These three preview flags have no sub-flags naming them.
        ''' </summary>
        <IsPreviewRight> Public Property AllowChecklists As Boolean
        <IsPreviewRight> Public Property AllowInfoboard As Boolean
        <IsPreviewRight> Public Property AllowNecessaryDocuments As Boolean

    End Class

End Namespace
