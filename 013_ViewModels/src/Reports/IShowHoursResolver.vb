' Two Boolean report options: whether hours are shown and whether they are net hours.
Namespace Reports
Public Interface IShowHoursResolver

    ReadOnly Property ShowHours As Boolean
    ReadOnly Property NettoHours As Boolean

End Interface
End Namespace
