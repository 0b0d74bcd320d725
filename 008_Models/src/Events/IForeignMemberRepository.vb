' Repository contract for ForeignMember. It has the usual add, delete, mark, clear and save
' members and a single lookup by Guid.
Namespace Events
    Public Interface IForeignMemberRepository

        Sub Add(ByVal foreignMember As ForeignMember)
        Sub Delete(ByVal foreignMember As ForeignMember)
        Sub MarkAsChanged(ByVal foreignMember As ForeignMember)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetForeignMember(ByVal id As Guid) As ForeignMember

    End Interface
End Namespace
