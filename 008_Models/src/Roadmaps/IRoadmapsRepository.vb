' Declares roadmap storage whose edits are staged with Add, MarkAsChanged and Delete, read by id
' or by a date interval.
Imports System.Linq.Expressions

Namespace Roadmaps
    Public Interface IRoadmapsDataComponent
        ReadOnly Property Roadmaps As IRoadmapsRepository
    End Interface

    Public Interface IRoadmapsRepository
        Inherits IRepository

        Sub Add(roadmap As Roadmap)
        Sub MarkAsChanged(roadmap As Roadmap)
        Sub Delete(roadmap As Roadmap)

        Function GetRoadmap(id As Guid) As Roadmap
        Function GetRoadmaps(intervalStart As Date, intervalEnd As Date) As IList(Of Roadmap)
    End Interface
End Namespace
