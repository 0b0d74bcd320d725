' Adapts a task-management UserStory into the ContentItem shape used by roadmap lists. Every
' display property reads live from the wrapped story rather than copying it, so later changes to
' the story show through. Both Create and the constructor reject a null story. The item type is
' fixed to UserStory, and GoalStep is always empty. Child items are not derived from the story;
' they are assigned from outside through SubItems.
Imports Models.TaskManagement

Namespace Roadmaps.Lists
    Public Class UserStoryContentItem
        Inherits ContentItem

        ''' <summary>
        ''' Set once in the constructor and never reassigned, so the property getters below can
        ''' dereference it without null checks.
        ''' </summary>
        Private _UserStory As UserStory
        Private _subItems As IEnumerable(Of ContentItem)

        Public Shared Function Create(story As UserStory) As UserStoryContentItem
            Return New UserStoryContentItem(story)
        End Function


        Public ReadOnly Property UserStory As UserStory
            Get
                Return _UserStory
            End Get
        End Property

        Sub New(story As UserStory)
            If story Is Nothing Then
                Throw New ArgumentNullException(NameOf(story))
            End If
            _UserStory = story
        End Sub

        Public Overrides ReadOnly Property Id As Guid
            Get
                Return UserStory.Id
            End Get
        End Property

        Public Overrides ReadOnly Property ParentId As Guid?
            Get
                ' Chapter wins over goal: a story with both is parented under its chapter, and the
                ' result is Nothing only when both are missing.
                Return If(UserStory.ChapterId, UserStory.GoalId)
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return UserStory.Name
            End Get
        End Property

        Public Overrides ReadOnly Property Color As Integer
            Get
                Return UserStory.Color
            End Get
        End Property

        Public Overrides ReadOnly Property SortId As String
            Get
                ' Zero means unsorted and yields an empty string, while for example 7 yields "7".
                Return If(UserStory.SortId <> 0, UserStory.SortId.ToString(), String.Empty)
            End Get
        End Property

        Public Overrides ReadOnly Property SortPrefix As String
            Get
                Return UserStory.SortPrefix
            End Get
        End Property

        Public Overrides ReadOnly Property GoalStep As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Overrides ReadOnly Property Priority As Integer?
            Get
                Return CType(UserStory.Priority, Integer?)
            End Get
        End Property

        Public Overrides ReadOnly Property Type As ContentTyp
            Get
                Return ContentTyp.UserStory
            End Get
        End Property

        Public Overrides Property SubItems As IEnumerable(Of ContentItem)
            Get
                Return _subItems
            End Get
            Set(value As IEnumerable(Of ContentItem))
                ' The shared Equals treats two Nothing values as equal, so assigning the current
                ' value again leaves the field untouched.
                If Not Equals(_subItems, value) Then
                    _subItems = value
                End If
            End Set
        End Property

    End Class
End Namespace
