' Shows the document that belongs to an infoboard item.
Namespace Infoboard.Commands
    Public Interface IShowInfoItemDocumentCommand

        Sub ShowDocument(infoItem As Models.Infoboard.InfoItem)

    End Interface
End Namespace
