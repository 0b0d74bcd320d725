' Describes one action of a task template, tied to its template by TemplateUID, with state, step,
' type, editor, and an optional deadline and reminder. Each Has flag reports whether its date is
' set. Switching a Has flag fills its date with today's date or clears it. CreateDuplicate copies
' an action into another template under a new ActionUID.
Imports HumanResourcesEnums
Imports ExtensionMethods

Namespace TaskManagement
    Public Class TaskTemplateAction
        Property ActionUID As Guid

        Property TemplateUID As Guid
        Property State As TaskActionStatus
        Property Text As String
        Property Title As String
        Property [Step] As Integer
        Property TypeUID As Guid?
        Property TypeName As String
        Property TypeShortName As String
        Property TypeColor As Integer
        Property TypeIcon() As Byte()

        Property EditorUID As Guid?
        Property EditorName As String
        Property DeadlineDelta As Double?
        Property Deadline As DateTime?

        ''' <summary>
        ''' Reads the auto-property's backing field for Deadline. The setter only acts on a change.
        ''' Switching from False to True stores today's date at midnight, so 10:45 becomes 00:00 of
        ''' the same day. Switching to False clears Deadline. Assigning the current value keeps an
        ''' existing date.
        ''' </summary>
        Property HasDeadline As Boolean
            Get
                Return _deadline.HasValue
            End Get
            Set(ByVal value As Boolean)
                If Not HasDeadline = value Then
                    If value Then
                        Deadline = Date.Now.Date
                    Else
                        Deadline = Nothing
                    End If
                End If
            End Set
        End Property
        Property ReminderDelta As Double?

        Property Reminder As DateTime?

        ''' <summary>
        ''' Works like HasDeadline but for Reminder. Assigning True when a reminder already exists
        ''' leaves that reminder unchanged.
        ''' </summary>
        Property HasReminder As Boolean
            Get
                Return _reminder.HasValue
            End Get
            Set(ByVal value As Boolean)
                If Not HasReminder = value Then
                    If value Then
                        Reminder = Date.Now.Date
                    Else
                        Reminder = Nothing
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Deadline is assigned before HasDeadline, so that flag finds no change. HasReminder comes
        ''' before Reminder, so it may briefly set today's date, but the following Reminder
        ''' assignment overwrites it. As a result, both dates end up equal to the source's, and
        ''' TypeIcon is the same array.
        ''' </summary>
        Function CreateDuplicate(templateUID As Guid) As TaskTemplateAction
            Return New TaskTemplateAction() With {.ActionUID = Guid.NewGuid(), .Deadline = Me.Deadline, .DeadlineDelta = Me.DeadlineDelta, .EditorName = Me.EditorName, .EditorUID = Me.EditorUID, .HasDeadline = Me.HasDeadline, .HasReminder = Me.HasReminder, .Reminder = Me.Reminder, .ReminderDelta = Me.ReminderDelta, .State = Me.State, .Step = Me.Step, .TemplateUID = templateUID, .Text = Me.Text, .Title = Me.Title, .TypeColor = Me.TypeColor, .TypeIcon = Me.TypeIcon, .TypeName = Me.TypeName, .TypeShortName = Me.TypeShortName, .TypeUID = Me.TypeUID}
        End Function


    End Class
End Namespace
