' Represents one selectable filter entry that wraps a value of T with display data, and raises
' IsSelectedChanged only when the selection actually flips. Shared helpers work on whole
' collections of entries. CreateList builds one entry per member of an enum T. GetDisplayString
' and GetSelected summarize the selected entries. AddChangedListeners and RemoveChangedListeners
' attach or detach one handler across every entry.
Imports HumanResourcesEnums
Imports System.Text

Namespace Common
    Public Class FilterData(Of T)
        Public Event IsSelectedChanged()

        Private _isSelected As Boolean
        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                ' Assigning the current value again raises no event, so listeners see real changes
                ' only.
                If _isSelected <> value Then
                    _isSelected = value
                    RaiseEvent IsSelectedChanged()
                End If
            End Set
        End Property
        Public Property Color As Integer
        Public Property Icon As Byte()
        Public Property Name As String
        Public Property ShortName As String
        Public Property SortId As Integer
        Public Property Value As T
        Public Property ParentValue As T
        Public Property EnumValue As Integer


        Public Sub New()

        End Sub

        Public Sub New(ByVal name As String, ByVal value As T, ByVal checked As Boolean)
            Me.Name = name
            Me.Value = value
            ' The setter raises the event here, but no handler can be attached yet during
            ' construction.
            Me.IsSelected = checked
        End Sub


        Public Shared Function CreateList(ByVal EnumAsString As EnumAsStringDelegate, ByVal checkedFunction As EnumCheckedDelegate) As List(Of FilterData(Of T))
            Dim filterList As New List(Of FilterData(Of T))

            ' T must be an enum type, otherwise GetValues throws; each member becomes one entry,
            ' with its text and checked state taken from the two delegates.
            For Each e As T In [Enum].GetValues(GetType(T))
                filterList.Add(New FilterData(Of T)(EnumAsString(e), e, checkedFunction(e)))
            Next

            Return filterList

        End Function

        Public Shared Function GetDisplayString(ByVal elements As IEnumerable(Of FilterData(Of T)), ByVal numberElements As Integer) As String
            If elements Is Nothing Then Return String.Empty
            Dim list As List(Of FilterData(Of T)) = elements.Where(Function(x) x.IsSelected).ToList

            Dim result As New StringBuilder

            For i As Integer = 0 To Math.Min(numberElements - 1, list.Count - 1)
                result.Append(list(i).ShortName)
                result.Append(", ")
            Next
            If list.Count > numberElements Then
                result.Append("...")
            Else
                If result.Length > 0 Then
                    ' Runs when every selected name fits; it strips the final ", ". The length
                    ' check skips this when nothing was appended.
                    result.Remove(result.Length - 2, 2)
                End If
            End If

            Return result.ToString
        End Function

        Public Shared Function GetSelected(ByVal elements As IEnumerable(Of FilterData(Of T))) As HashSet(Of T)
            If elements Is Nothing Then Return New HashSet(Of T)()

            Dim result As New HashSet(Of T)

            ' Duplicate values among selected entries collapse into one set member.
            For Each element In elements
                If element.IsSelected Then
                    result.Add(element.Value)
                End If
            Next
            Return result

        End Function

        Public Shared Sub AddChangedListeners(ByVal items As IEnumerable(Of FilterData(Of T)), ByVal handler As IsSelectedChangedEventHandler)
            If items Is Nothing Then Return
            For Each item As FilterData(Of T) In items
                AddHandler item.IsSelectedChanged, handler
            Next
        End Sub
        Public Shared Sub RemoveChangedListeners(ByVal items As IEnumerable(Of FilterData(Of T)), ByVal handler As IsSelectedChangedEventHandler)
            If items Is Nothing Then Return
            For Each item As FilterData(Of T) In items
                ' Detaching only takes effect for the same handler that was attached.
                RemoveHandler item.IsSelectedChanged, handler
            Next
        End Sub


        Public Delegate Function EnumAsStringDelegate(ByVal EnumValue As T) As String
        Public Delegate Function EnumCheckedDelegate(ByVal EnumValue As T) As Boolean
    End Class
End Namespace
