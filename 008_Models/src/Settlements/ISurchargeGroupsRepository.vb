' Contract for surcharge groups with queued edits. GetCurrentGroups takes no filter and returns an
' IList.
Namespace Settlements

    Public Interface ISurchargeGroupsRepository

        Sub Add(ByVal group As SurchargeGroup)
        Sub Delete(ByVal group As SurchargeGroup)
        Sub MarkAsChanged(ByVal group As SurchargeGroup)
        Sub ClearChanges()

        Function GetCurrentGroups() As IList(Of SurchargeGroup)

    End Interface

End Namespace
