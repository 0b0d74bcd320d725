' Supplies the selected report items as an untyped sequence of Object.
Namespace Reports
Public Interface ISelectItemsResolver

    ReadOnly Property SelectedItems As IEnumerable(Of Object)

End Interface
End Namespace
