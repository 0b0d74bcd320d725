' Stores a mail linked to a record, together with who created it, when, and its category, group,
' title, note, visibility and state. Create builds one by copying a MailBase and then filling in
' the link and creation fields.
Imports HumanResourcesEnums
Imports Models.Base
Imports ExtensionMethods

Namespace Mails

	Public Class Mail
		Inherits MailBase
		Public Sub New()
		End Sub

		Public Shared Function Create(base As MailBase, linkTyp As MailLinkTypen, linkId As Guid, creatorId As Guid) As Mail

			Dim result As New Mail()
			result.CopyFrom(base)

			With result
				.LinkTyp=linkTyp
				.LinkId=linkId
				' The null-conditional makes a missing base give the title "Ablage: ()" instead of
				' failing here.
				.Titel = $"Ablage: ({base?.Subject})"
				.CreatorId = creatorId
				.CreatedAt = Date.Now
			End With
			Return result

		End Function

		Public Property LinkTyp As MailLinkTypen
		Public Property LinkId As Guid
		Public Property CreatorId As Guid
		Public Property CreatedAt As DateTime
		Public Property CategoryId As Guid?
		Public Property CategoryName As String
		Public Property GroupId As Guid?
		Public Property GroupName As String
		Public Property Titel As String
		Public Property Note As String
		Public Property Visibility As Sichtbarkeitslevel
		Public Property State As MailStatus

	End Class
End Namespace
