' A titled, colored group of plan sets; only the titled constructor assigns a new Id, so the
' parameterless one leaves Id as Guid.Empty.
Imports System.Collections.ObjectModel

Namespace Planning
    Public Class Group
        Public Sub New(titel As String)
            Me.New()
            Id = Guid.NewGuid()
            Me.Titel = titel
        End Sub
        Public Sub New()
        End Sub

        Public Property Id As Guid
        Public Property Titel As String
        Public Property Color As Integer
        Public Property GroupedPlans As New ObservableCollection(Of GroupedPlans)
    End Class
End Namespace
