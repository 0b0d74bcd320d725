' Exposes the attachments repository as a single read-only data component property.
Namespace Documents

Public Interface IAttachmentsDataComponent

    ReadOnly Property Attachments() As IAttachmentsRepository

End Interface

End Namespace
