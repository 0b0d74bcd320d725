' Three summary kinds, Editor, Project and Folder, numbered 0 to 2.
Namespace TaskManagement

    Public Enum TaskSummaryTyp
        Editor
        Project
        Folder
    End Enum

End Namespace
