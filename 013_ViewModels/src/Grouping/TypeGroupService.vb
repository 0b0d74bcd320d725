' Copies each item's type id, name, sort order, color and icon into its generic grouping
' properties. GetGroupings does that copy itself and then returns the items as their own groups,
' one per distinct grouping as judged by GroupableComparer, so no external lookup is needed.
Namespace Grouping
    Public Class TypeGroupService
        Inherits GroupServiceBase
        Implements IGroupService(Of Models.Grouping.ITypeGroupable)

        Public Sub New()
            MyBase.New(Nothing)
        End Sub

        Public Sub SetGroupings(items As IEnumerable(Of Models.Grouping.ITypeGroupable)) Implements IGroupService(Of Models.Grouping.ITypeGroupable).SetGroupings
            ClearGroupings(items)

            For Each item As Models.Grouping.ITypeGroupable In items
                item.Groupable_Id = item.Groupable_TypeId
                item.Groupable_Name = item.Groupable_TypeName
                item.Groupable_Sort = item.Groupable_TypeSort
                item.Groupable_Color = item.Groupable_TypeColor
                item.Groupable_Icon = item.Groupable_TypeIcon
            Next
        End Sub

        Public Function GetGroupings(items As IEnumerable(Of Models.Grouping.ITypeGroupable)) As IEnumerable(Of Models.Grouping.IGroupable) Implements IGroupService(Of Models.Grouping.ITypeGroupable).GetGroupings
            ' Copying into a list enumerates the source only once, and both SetGroupings and
            ' Distinct then work on the same objects.
            Dim typesAsList = New List(Of Models.Grouping.ITypeGroupable)(items)
            SetGroupings(typesAsList)

            ' Distinct keeps the first item found for each grouping, and that item stands in as
            ' the group.
            Return typesAsList.Distinct(New GroupableComparer).ToList
        End Function

    End Class
End Namespace
