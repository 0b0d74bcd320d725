' Boolean report option for whether the plan state is shown.
Namespace Reports
Public Interface IShowPlanStateResolver

    ReadOnly Property ShowPlanState As Boolean

End Interface
End Namespace
