' Plain data holder for a system's folder entry, linked by SystemUID, with path, parent, state,
' validity period, and category, creator and group details; no logic.
Imports HumanResourcesEnums

Namespace CustomerManagement
    Public Class SystemFolder

#Region "Properties"

        Public Property FolderUID As Guid
        Public Property SystemUID As Guid
        Public Property AddressUID As Guid?
        Public Property Folder As String
        Public Property Name As String
        Public Property Note As String
        Public Property ParentFolder As String
        Public Property ParentFolderType As String
        Public Property Release As String
        Public Property SortId As Integer
        ''' <summary>
        ''' Typed by the SystemOrdnerStatuswerte enum, which comes from the imported
        ''' HumanResourcesEnums namespace.
        ''' </summary>
        Public Property State As SystemOrdnerStatuswerte
        Public Property ValidFrom As DateTime?
        Public Property ValidTo As DateTime?

#Region "Category"

        ''' <summary>
        ''' CategoryUID is nullable but CategoryColor is a plain Integer, so an entry without a
        ''' category still reports a color of 0 unless one is set.
        ''' </summary>
        Public Property CategoryUID As Guid?
        Public Property CategoryColor As Integer
        Public Property CategoryName As String
        Public Property CategoryShortname As String

#End Region

        Public Property CreatorUID As Guid
        Public Property CreatorName As String

        Public Property GroupUID As Guid?
        Public Property GroupColor As Integer
        Public Property GroupName As String
        Public Property GroupShortname As String

#End Region

    End Class
End Namespace
