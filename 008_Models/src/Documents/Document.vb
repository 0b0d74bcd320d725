' Extends DocumentBase with ownership, validity, visibility and the display data of a category and
' a group. It offers two ways to move state between instances. Copy builds a new Document that
' carries over every property named in its initializer, including ones inherited from
' DocumentBase. UpdateAssignmentData overwrites only the folder, category, group, visibility and
' validity fields from another instance. Identity, file, content and creator fields are left in
' place.
Option Strict On
Imports HumanResourcesEnums
Imports Models.Documents.IO

Namespace Documents

    Public Class Document
        Inherits DocumentBase

#Region "Properties - Document"

        Public Property ObjectUID As Guid?

        Public Property Comment As String

        Public Property DocumentType As Dokumenttypen

        Public Property Note As String

        Public Property Password As String

        Public Property ValidFrom As Date?

        Public Property ValidTo As Date?

        Public Property Visibility As Sichtbarkeitslevel

        Public Property CreatorUID As Guid

        Public Property CreatedAt As Date

        Public Property CreatorName As String

#End Region

#Region "Properties - Category"

        ''' <summary>
        ''' The nullable category key sits beside its name, short name and colour.
        ''' UpdateAssignmentData replaces all four together, so the key and its display values stay
        ''' in step.
        ''' </summary>
        Public Property CategoryUID As Guid?
        Public Property CategoryColor As Integer
        Public Property CategoryName As String
        Public Property CategoryShortname As String

#End Region

#Region "Properties - Group"

        Public Property GroupUID As Guid?
        Public Property GroupColor As Integer
        Public Property GroupName As String
        Public Property GroupShortname As String

#End Region

        ''' <summary>
        ''' Values are assigned one member at a time. A property added later to Document or
        ''' DocumentBase is not copied unless it is also added to this initializer. Id, Edited and
        ''' DataLoaded are carried over as well, so the copy stands for the same record in the same
        ''' state.
        ''' </summary>
        Public Function Copy() As Document
            Dim cpy As New Document With {
                .BasefolderName = BasefolderName,
                .BasefolderPath = BasefolderPath,
                .BasefolderStoreType = BasefolderStoreType,
                .BasefolderUID = BasefolderUID,
                .CategoryColor = CategoryColor,
                .CategoryName = CategoryName,
                .CategoryShortname = CategoryShortname,
                .CategoryUID = CategoryUID,
                .Comment = Comment,
                .CreatedAt = CreatedAt,
                .CreatorName = CreatorName,
                .CreatorUID = CreatorUID,
                .Data = Data,
                .DataLoaded = DataLoaded,
                .DocumentType = DocumentType,
                .Id = Id,
                .Edited = Edited,
                .Extension = Extension,
                .Filename = Filename,
                .GroupColor = GroupColor,
                .GroupName = GroupName,
                .GroupShortname = GroupShortname,
                .GroupUID = GroupUID,
                .LinkType = LinkType,
                .LinkUID = LinkUID,
                .Name = Name,
                .Note = Note,
                .ObjectUID = ObjectUID,
                .OriginFile = OriginFile,
                .Password = Password,
                .Subfolder = Subfolder,
                .ValidFrom = ValidFrom,
                .ValidTo = ValidTo,
                .Visibility = Visibility
            }

            Return cpy
        End Function

        ''' <summary>
        ''' Takes where and how a document is filed from base. Name, Filename, Extension, Data,
        ''' Comment, Note, Password, ObjectUID, Id, Edited and the creator fields keep their current
        ''' values. Passing Nothing raises a NullReferenceException at the first member read.
        ''' </summary>
        Public Sub UpdateAssignmentData(ByVal base As Document)

            With base
                BasefolderUID = .BasefolderUID
                BasefolderStoreType = .BasefolderStoreType
                BasefolderPath = .BasefolderPath
                BasefolderName = .BasefolderName
                Subfolder = .Subfolder
                CategoryUID = .CategoryUID
                CategoryName = .CategoryName
                CategoryShortname = .CategoryShortname
                CategoryColor = .CategoryColor
                GroupUID = .GroupUID
                GroupName = .GroupName
                GroupShortname = .GroupShortname
                GroupColor = .GroupColor

                ' Visibility and the validity period count as part of the assignment here, so they
                ' are replaced along with folder, category and group.
                Visibility = .Visibility
                ValidFrom = .ValidFrom
                ValidTo = .ValidTo
            End With
        End Sub

    End Class

End Namespace
