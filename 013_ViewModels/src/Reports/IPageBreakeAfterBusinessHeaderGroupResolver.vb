' Boolean flag for a page break after the business header group.
Namespace Reports
Public Interface IPageBreakeAfterBusinessHeaderGroupResolver

    ReadOnly Property PageBreakAfterBusinessHeaderGroup As Boolean

End Interface
End Namespace
