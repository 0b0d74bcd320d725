' Groups items of type T: one call assigns groupings to the items, and the other returns the
' groups.
Imports Models.Grouping

Namespace Grouping

	Public Interface IGroupService(Of T)

		Sub SetGroupings(items As IEnumerable(Of T))

		Function GetGroupings(items As IEnumerable(Of T)) As IEnumerable(Of IGroupable)

	End Interface


End Namespace
