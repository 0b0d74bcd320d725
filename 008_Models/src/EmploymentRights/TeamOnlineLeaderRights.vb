' Holds the feature flags for a team leader, laid out like the employee rights: Boolean properties
' that default to False, with Subright naming a parent flag by string and IsPreviewRight marking
' the parents.
Imports HumanResourcesEnums

Namespace EmploymentRights

    Public Class TeamOnlineLeaderRights

        Public Property AllowAbsences As Boolean
        Public Property AllowEmployeeList As Boolean
        Public Property AllowMessages As Boolean
        Public Property AllowNotes As Boolean
        Public Property AllowPresences As Boolean
        Public Property AllowProductivity As Boolean
        Public Property AllowStartpage As Boolean
        Public Property AllowTasks As Boolean
        <IsPreviewRight> Public Property AllowSwap As Boolean
        <Subright("AllowSwap")> Public Property AllowAuthorizeSwap As Boolean
        <Subright("AllowSwap")> Public Property AllowCreateOffers As Boolean
        <IsPreviewRight> Public Property AllowChat As Boolean
        <Subright("AllowChat")> Public Property AllowCreateNewsfeeds As Boolean
        ''' <summary>
        ''' AllowAnalysis heads two analysis sub-flags, so renaming it means editing their Subright
        ''' strings too.
        ''' </summary>
        <IsPreviewRight> Public Property AllowAnalysis As Boolean
        <Subright("AllowAnalysis")> Public Property AllowCommitmentAnalysis As Boolean
        <Subright("AllowAnalysis")> Public Property AllowTimeAccountsAnalysis As Boolean
        ''' <summary>
        ''' A preview flag with no sub-flags.
        ''' </summary>
        <IsPreviewRight> Public Property AllowEditTeams As Boolean

    End Class

End Namespace
