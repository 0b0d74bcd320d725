Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeePortal
Imports Models.Repositories

Namespace EmployeePortal
    ''' <summary>
    ''' The messages of the employee portal. Added messages are stored active from the moment they
    ''' are saved; SaveChanges(context) only stages them.
    ''' </summary>
    Public Class MessagesRepository
        Implements IMessagesRepository

        ''' <summary>
        ''' Each SaveChanges() and GetMessages call gets its own context from this factory and
        ''' disposes it when done.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Messages waiting to be written; because this is a set, adding a message that is already
        ''' pending does not stage it twice.
        ''' </summary>
        Private ReadOnly _newMessages As New HashSet(Of Message)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(message As Message) Implements IMessagesRepository.Add
            ' Nothing is ignored rather than rejected.
            If message IsNot Nothing Then _newMessages.Add(message)
        End Sub

        Public Sub ClearChanges() Implements IMessagesRepository.ClearChanges
            _newMessages.Clear()
        End Sub

        ''' <summary>
        ''' The order matters: rows are staged, then committed, and only then is the pending set
        ''' cleared, so if the commit throws, the messages stay pending for another attempt.
        ''' </summary>
        Public Sub SaveChanges() Implements IMessagesRepository.SaveChanges
            Using context = _contextFactory.Invoke
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Adds rows to the given context but neither commits nor clears the pending set; the
        ''' caller must do both, or a second call stages the same messages again as new rows.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            ' Taken once, so every row of a batch gets the same Start.
            Dim now = Date.Now
            context.NachrichtenSet.AddRange(_newMessages.Select(Function(x) New Nachrichten With {
                .NachrichtUID = x.MessageUID, .Aktiv = True, .Start = now, .Hintergrundfarbe = x.BackColor, .Fällig = x.Deadline, .Ablauf = x.Expiry,
                .ErledigungNotwendig = x.NeedsProcessing, .Wichtigkeit = x.Priority, .Text = x.Text, .TextFarbe = x.TextColor, .TextFontName = x.TextFontName,
                .TextFontSize = x.TextFontSize, .Titel = x.Title, .TitelFarbe = x.TitleColor, .TitelFontName = x.TitleFontName, .TitelFontSize = x.TitleFontSize}))
        End Sub

        Public Function GetMessages(query As IQuery(Of Message)) As IEnumerable(Of Message) Implements IMessagesRepository.GetMessages
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
            Using context = _contextFactory.Invoke
                ' The filter runs on the projected Message, so it is written against Message
                ' properties; a missing background colour becomes 0, and ToList runs the query
                ' before the context is disposed.
                Return context.NachrichtenSet.Select(Function(x) New Message With {
                    .MessageUID = x.NachrichtUID, .BackColor = If(x.Hintergrundfarbe, 0), .Deadline = x.Fällig, .Expiry = x.Ablauf,
                    .NeedsProcessing = x.ErledigungNotwendig, .Priority = CType(x.Wichtigkeit, HumanResourcesEnums.NachrichtenWichtigkeit), .Text = x.Text,
                    .TextColor = x.TextFarbe, .TextFontName = x.TextFontName, .TextFontSize = CSng(x.TextFontSize), .Title = x.Titel, .TitleColor = x.TitelFarbe,
                    .TitleFontName = x.TitelFontName, .TitleFontSize = CSng(x.TitelFontSize)}).
                    Where(query.AsExpression()).ToList()
            End Using
        End Function
    End Class
End Namespace
