Namespace Hierarchies
    ''' <summary>
    ''' Ranks the participant types of sprints and meetings: where a user takes part more than once,
    ''' the entry with the highest level counts. Leiter ranks highest.
    ''' </summary>
    Public Class Solrotro
        Public Shared Function GetLevel(type As SprintTeilnehmerTypen) As Integer
            Select Case type
                Case SprintTeilnehmerTypen.Leiter
                    Return 2
                Case SprintTeilnehmerTypen.Arbeiter
                    Return 1
                Case Else
                    Return 0
            End Select
        End Function

        Public Shared Function GetLevel(type As TeilnehmerTypen) As Integer
            Select Case type
                Case TeilnehmerTypen.Leiter
                    Return 4
                Case TeilnehmerTypen.Assistent
                    Return 3
                Case TeilnehmerTypen.AssistentHintergrund
                    Return 2
                Case TeilnehmerTypen.Teilnehmer
                    Return 1
                Case Else
                    Return 0
            End Select
        End Function
    End Class
End Namespace
