' Holds a file in memory for IFile consumers. Each instance gets a fresh Guid when it is created.
' Its path representation is the prefix "Temporär" plus Filename, so it names no real disk path.
Imports Models.Documents.IO

Namespace Documents

Public Class StreamFile
	Implements IFile

	Public ReadOnly Property Id As Guid = Guid.NewGuid() Implements IFile.Id

	Public Property Extension As String Implements IFile.Extension
	Public Property Data As Byte() Implements IFile.Data
	Public Property Name As String Implements IFile.Name

	Public Property Filename As String Implements IFile.Filename

	Public ReadOnly Property PathRepresentationValue As String Implements IFile.PathRepresentationValue
		Get
			Return String.Format("Temporär {0}", Filename)
		End Get
	End Property

End Class

End Namespace
