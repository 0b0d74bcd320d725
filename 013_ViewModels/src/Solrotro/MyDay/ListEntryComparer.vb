' Compares list entries by Id alone, so hash-based collections and set operations treat entries
' that share an Id as duplicates.
Imports Models.Solrotro.MyDay

Namespace Solrotro.MyDay

	Public Class ListEntryComparer
		Implements IEqualityComparer(Of ListEntry)

#Region "Public Methods"

		Public Overloads Function Equals(x As ListEntry, y As ListEntry) As Boolean Implements IEqualityComparer(Of ListEntry).Equals
			Return x.Id = y.Id
		End Function

		Public Overloads Function GetHashCode(obj As ListEntry) As Integer Implements IEqualityComparer(Of ListEntry).GetHashCode
			' Hashing only the Id keeps this consistent with Equals, so entries with equal Ids
			' share a hash.
			Return obj.Id.GetHashCode()
		End Function

#End Region 'Public Methods

	End Class

End Namespace
