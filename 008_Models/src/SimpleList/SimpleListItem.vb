' Represents one entry of a simple list. It records who created and completed the entry, which
' list and linked record it belongs to, and copies of the category, group and type names and icon.
' It also holds the entry's own name, sort order, count, price, notes, state, visibility and
' timestamps. Its only behaviour is Copy, which overwrites this instance's values with another
' item's.
Namespace SimpleList
Public Class SimpleListItem
    Public Property ItemUID As Guid
    Public Property CreatorUID As Guid

    Public Property CompletedFromUID As Guid?

    ''' <summary>
    ''' These three properties describe the list the item belongs to and that list's link. The
    ''' item's own link is held separately in LinkTyp and LinkUID.
    ''' </summary>
    Public Property SimpleListUID As Guid?
    Public Property SimpleListLinkTyp As HumanResourcesEnums.SimpleListLinkTypen?
    Public Property SimpleListLinkUID As Guid?

    Public Property CategoryUID As Guid?
    Public Property CategoryName As String
    Public Property CategoryShortName As String
    Public Property GroupUID As Guid?
    Public Property GroupName As String
    Public Property GroupShortName As String
    Public Property TypUID As Guid?
    Public Property TypName As String
    Public Property TypShortName As String
    ''' <summary>
    ''' This is a reference-type array, so Copy makes both items point to the same icon bytes;
    ''' changing the bytes through one item affects the other.
    ''' </summary>
    Public Property TypIcon As Byte()

    ''' <summary>
    ''' Unlike SimpleListLinkTyp, this enum is not nullable. An unset item therefore holds the
    ''' enum's zero value, even when LinkUID is Nothing.
    ''' </summary>
    Public Property LinkTyp As HumanResourcesEnums.SimpleListItemLinkTypen
    Public Property LinkUID As Guid?

    Public Property Name As String
    Public Property Sort As Integer
    Public Property Count As Integer
    Public Property Price As Decimal?
    Public Property Note As String
    Public Property Comment As String

    Public Property State As HumanResourcesEnums.SimpleListItemStatus

    Public Property Visibility As HumanResourcesEnums.Sichtbarkeitslevel

    Public Property Privat As Boolean

    Public Property CreatedAt As Date
    Public Property CompletedAt As Date?

    ''' <summary>
    ''' Passing Nothing does nothing, and the target keeps its current values. Otherwise every
    ''' declared property is assigned from the source. Strings and TypIcon end up shared by
    ''' reference, while the nullable and value-type fields are copied by value.
    ''' </summary>
    Sub Copy(from As SimpleListItem)
        If (from IsNot Nothing) Then
            ItemUID = from.ItemUID
            CreatorUID = from.CreatorUID
            CompletedFromUID = from.CompletedFromUID
            SimpleListUID = from.SimpleListUID
            SimpleListLinkUID = from.SimpleListLinkUID
            SimpleListLinkTyp = from.SimpleListLinkTyp
            CategoryUID = from.CategoryUID
            CategoryName = from.CategoryName
            CategoryShortName = from.CategoryShortName
            GroupUID = from.GroupUID
            GroupName = from.GroupName
            GroupShortName = from.GroupShortName
            TypUID = from.TypUID
            TypName = from.TypName
            TypShortName = from.TypShortName
            TypIcon = from.TypIcon
            LinkTyp = from.LinkTyp
            LinkUID = from.LinkUID
            Name = from.Name
            Sort = from.Sort
            Count = from.Count
            Price = from.Price
            Note = from.Note
            Comment = from.Comment
            State = from.State
            Visibility = from.Visibility
            Privat = from.Privat
            CreatedAt = from.CreatedAt
            CompletedAt = from.CompletedAt
        End If
    End Sub

End Class
End Namespace
