' Holds one note attached to another record through LinkType and LinkUID, with optional parent and
' root note links, state, text in plain and RTF form, visibility and edit rules, and the creator's
' display data. UpdateDataFromNote copies another instance's contents into an existing one while
' keeping that one's NoteUID.
Imports HumanResourcesEnums

Namespace Notes
    Public Class Note
        Public Property NoteUID As Guid
        Public Property CreatorUID As Guid
        Public Property LinkType As NotizenLinkTypen
        Public Property LinkUID As Guid
        Public Property ParentNoteUID As Guid?
        Public Property RootNoteUID As Guid?
        Public Property State As NotizStatus
        Public Property SortID As Integer
        Public Property CreationDay As DateTime
        Public Property IsPrivate As Boolean
        Public Property RtfText As String
        Public Property NoteDay As Date?
        Public Property Text As String
        Public Property Title As String
        Public Property VisibilityLevel As Sichtbarkeitslevel
        Public Property CreatorFoto As Byte()
        Public Property CreatorName As String
        Public Property CreatorShortName As String
        Public Property Amount As Double
        Public Property Value As Double
        Public Property EditFrom As NotizBearbeitbarDurch
        Public Property MyDayDate As Date?
        Public Property ShowIn As NotizAnzeigenIn

        ''' <summary>
        ''' Copies every property of the given note except NoteUID, so this instance keeps its own
        ''' identity while taking over the other's content. Passing Nothing leaves this instance
        ''' unchanged.
        ''' </summary>
        Public Sub UpdateDataFromNote(note As Note)
            If note IsNot Nothing Then
                CreatorUID = note.CreatorUID
                LinkType = note.LinkType
                LinkUID = note.LinkUID
                ParentNoteUID = note.ParentNoteUID
                RootNoteUID = note.RootNoteUID
                State = note.State
                SortID = note.SortID
                CreationDay = note.CreationDay
                IsPrivate = note.IsPrivate
                RtfText = note.RtfText
                NoteDay = note.NoteDay
                Text = note.Text
                Title = note.Title
                VisibilityLevel = note.VisibilityLevel
                ' The array is assigned by reference, so both notes then share one byte array, and
                ' a change to its bytes shows in both.
                CreatorFoto = note.CreatorFoto
                CreatorName = note.CreatorName
                CreatorShortName = note.CreatorShortName
                Amount = note.Amount
                Value = note.Value
                EditFrom = note.EditFrom
                MyDayDate = note.MyDayDate
                ' A property added to Note must also be copied here, or updates made through this
                ' method will drop it.
                ShowIn = note.ShowIn
            End If
        End Sub
    End Class
End Namespace
