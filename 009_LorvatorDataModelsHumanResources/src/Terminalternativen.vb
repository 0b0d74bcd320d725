''' <summary>
''' Holds one alternative date and end time for a Termine, referenced through TerminUID. Its
''' TerminVotings set starts empty rather than Nothing.
''' </summary>
Public Class Terminalternativen

   Public Property TerminalternativeUID As Guid
   Public Property TerminUID As Guid
   Public Property Datum As Date
   Public Property Notiz As String
   Public Property Endzeit As Date
   Public Property Status As Integer
   Public Overridable Property Termine As Termine
   Public Overridable Property TerminVotings As ICollection(Of TerminVotings) = New HashSet(Of TerminVotings)

End Class
