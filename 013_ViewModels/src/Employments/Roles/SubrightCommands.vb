' Lists the properties of a rights object whose Subright attribute names a given parent right, as
' SelectableSubright entries. GetSubrights finds them by reflection and, for each one, records a
' German label from GetGermanSubrightName, the property name, the property's current value as
' Checked, and the rights object itself. When nothing matches, it returns Nothing rather than an
' empty list.
Imports System.Reflection
Imports Models.EmploymentRights

Namespace Employments.Roles
    Public Class SubrightCommands

        Public Shared Function GetSubrights(rights As Object, rootRightName As String) As IEnumerable(Of SelectableSubright)
            Dim subrights = rights.GetType() _
                              .GetProperties() _
                              .Where(Function(s)
                                         ' Compares ParentRight with rootRightName by string
                                         ' equality; properties without the attribute are skipped.
                                         Return s.GetCustomAttribute(Of Subright)() IsNot Nothing AndAlso
                                                    s.GetCustomAttribute(Of Subright)().ParentRight = rootRightName
                                     End Function)

            ' Where never yields Nothing, so only the Any check decides this; callers receive
            ' Nothing instead of an empty list and must test for it.
            If subrights Is Nothing OrElse Not subrights.Any() Then Return Nothing

            Dim result As New List(Of SelectableSubright)
            For Each p In subrights
                ' Name gets the German label, while PropertyName keeps the exact property name, so
                ' each entry can still be matched back to its property.
                result.Add(New SelectableSubright() With {
                           .Name = GetGermanSubrightName(p.Name),
                       .PropertyName = p.Name,
                       .Checked = p.GetValue(rights),
                       .Right = rights
                       })
            Next

            Return result
        End Function

        Private Shared Function GetGermanSubrightName(rightName As String) As String
            ' Maps property names to German display labels; a name must match exactly, and any
            ' unlisted name, including a newly added subright, falls through to Case Else.
            Select Case rightName
                Case "AllowDepartmentPlan"
                    Return "Abteilungsplan"
                Case "AllowSeeSwapCommitments"
                    Return "Tauscheinsätze"
                Case "AllowSeeFreeCommitments"
                    Return "Freie Einsätze"
                Case "AllowCommitmentOffers"
                    Return "Einsatzangebot machen"
                Case "AllowTakeOverFreeCommitmentsDirectly"
                    Return "Freie Einsätze direkt übernehmen"
                Case "AllowReleaseCommitments"
                    Return "Meine Einsätze freigeben"
                Case "AllowSwapOffers"
                    Return "Tauschangebote machen"
                Case "AllowFinishSwap"
                    Return "Meinen Tausch abschließen"
                Case "AllowPostingInOrganizationChat"
                    Return "Posts im Organisationschat erstellen"
                Case "AllowPostingInCompanyChat"
                    Return "Posts im Firmenchat erstellen"
                Case "AllowPostingInBusinessChat"
                    Return "Posts im Betriebschat erstellen"
                Case "AllowPostingInDepartmentChat"
                    Return "Posts im Abteilungschat erstellen"
                Case "AllowPostingInTeamChat"
                    Return "Posts im Teamchat erstellen"
                Case "AllowCommitmentPosts"
                    Return "Einsatzposts erstellen"
                Case "AllowCreatingFeeds"
                    Return "Konversationen erstellen"
                Case "AllowAuthorizeSwap"
                    Return "genehmigen"
                Case "AllowCreateOffers"
                    Return "Angebote erstellen"
                Case "AllowCreateNewsfeeds"
                    Return "Newsfeeds erstellen"
                Case "AllowCommitmentAnalysis"
                    Return "Einsatzauswertungen"
                Case "AllowTimeAccountsAnalysis"
                    Return "Zeitkontoauswertungen"

                Case Else
                    ' Falling back to the property name means an unmapped subright still gets a
                    ' usable label.
                    Return rightName
            End Select
        End Function
    End Class
End Namespace
