Imports HumanResourcesEnums

Namespace MeetingManagement
  ''' <summary>
  ''' A board member's vote on a meeting alternative: not cast yet, or one of the alternative votings.
  ''' </summary>
  Partial Public Class BoardVoting

    Public Enum BoardVotingKind
      NotVoted
      Maybe
      Ok
      NotOk
      NoStatement
    End Enum

    ''' <summary>
    ''' Nothing while no vote is cast; otherwise the voting in the order of TerminAlternativeVoting.
    ''' </summary>
    Public Shared Function GetVoting(kind As BoardVotingKind) As TerminAlternativeVoting?
      If kind = BoardVotingKind.NotVoted Then Return Nothing
      Return CType(kind - 1, TerminAlternativeVoting)
    End Function

  End Class
End Namespace
