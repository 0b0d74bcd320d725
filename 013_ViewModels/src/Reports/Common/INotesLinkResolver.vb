' Resolves the note link used by reports: a nullable Guid, a nullable NotizenLinkTypen, and a
' NoteListTyp that is never Nothing.
Namespace Reports.Common
Public Interface INotesLinkResolver

    ReadOnly Property NoteLinkId As Guid?

    ReadOnly Property NoteLinkTyp As HumanResourcesEnums.NotizenLinkTypen?

    ReadOnly Property NoteListTyp As NoteListTyp

End Interface
End Namespace
