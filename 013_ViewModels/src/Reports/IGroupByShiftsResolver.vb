' Boolean report option for grouping by shifts.
Namespace Reports
Public Interface IGroupByShiftsResolver

    ReadOnly Property GroupByShifts As Boolean

End Interface
End Namespace
