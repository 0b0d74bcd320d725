' Holds the plans of one day within a group, found by group id, date and position index.
Imports System.Collections.ObjectModel
Imports ExtensionMethods

Namespace Planning
    Public Class DayPlans
        Public Sub New()
        End Sub

        Public Property GroupId As Guid
        Public Property Day As DateTime
        Public Property Index As Integer
        ''' <summary>
        ''' Starts as an empty collection, so plans can be added without creating it first.
        ''' </summary>
        Public Property Plans As New ObservableCollection(Of Plan)
    End Class
End Namespace
