' Whether daily task summaries add up points or count tasks.
Namespace TaskManagement

    Public Enum TaskSummaryMode
        Points
        Count
    End Enum

End Namespace
