' Adapts a mail server for list display by adding a reachability flag and the box types to show,
' filled by the Create factory from a source server.
Imports Models.Mails

Namespace Mails.List

  Public Class ListMailServer
    Inherits MailServer

    Public Shared Function Create(source As MailServer, Optional boxes As IEnumerable(Of MailServerBoxTypes) = Nothing) As ListMailServer
      Dim result As New ListMailServer()
      result.CopyFrom(source, Nothing)
      ' If no boxes are passed, this replaces the constructor's empty array with Nothing.
      result.Boxes = boxes

      Return result
    End Function

    Public Property CanReachServer As Boolean

    Public Sub New()
      MyBase.New()
      Boxes = New MailServerBoxTypes() {}
    End Sub

    Public Property Boxes As IEnumerable(Of MailServerBoxTypes)

  End Class

End Namespace
