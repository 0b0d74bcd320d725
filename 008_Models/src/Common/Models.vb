' Defines the data contract classes that DataContractSerializer writes and reads, each a flat set
' of properties with a fixed contract name in one shared XML namespace. Every member sets
' EmitDefaultValue to False, so a property holding its type's default (Guid.Empty, 0, False,
' Date.MinValue, or Nothing) is left out of the serialized form and reads back as that same
' default. RibbonSetting and View add CopyFrom to overwrite an existing instance from another one,
' and both ignore a Nothing source.
Imports System.Runtime.Serialization
Imports HumanResourcesEnums

Namespace Common

#Region "[SpecialDay]"
''' <summary>
''' A dated special day with a priority, a category and a group given both as key and as name, and
''' lists of the businesses and departments it applies to.
''' </summary>
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="SpecialDay")> Public Class SpecialDay
    <DataMember(EmitDefaultValue:=False)> Public Property Id As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property Name As String
    <DataMember(EmitDefaultValue:=False)> Public Property Day As DateTime
    <DataMember(EmitDefaultValue:=False)> Public Property Priority As Integer
    <DataMember(EmitDefaultValue:=False)> Public Property CategoryUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property CategoryName As String
    <DataMember(EmitDefaultValue:=False)> Public Property GroupUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property GroupName As String
    ''' <summary>
    ''' Because defaults are not emitted, a False IsActive or IsDeleted produces no element at all,
    ''' and readers get False either way.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)> Public Property IsActive As Boolean
    <DataMember(EmitDefaultValue:=False)> Public Property Color As Integer
    <DataMember(EmitDefaultValue:=False)> Public Property Note As String
    ''' <summary>
    ''' An unset list is omitted and reads back as Nothing, while an empty but assigned list is
    ''' still written, so callers must check for Nothing as well as for an empty sequence.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)> Public Property Businesses As IEnumerable(Of Guid)
    <DataMember(EmitDefaultValue:=False)> Public Property Departments As IEnumerable(Of Guid)
    <DataMember(EmitDefaultValue:=False)> Public Property IsDeleted As Boolean
End Class
#End Region

#Region "[Sticker]"
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="Sticker")> Public Class Sticker
    <DataMember(EmitDefaultValue:=False)> Public Property StickerUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property Color As Integer
    <DataMember(EmitDefaultValue:=False)> Public Property Name As String
    <DataMember(EmitDefaultValue:=False)> Public Property Shortname As String
    <DataMember(EmitDefaultValue:=False)> Public Property SortId As Integer
    <DataMember(EmitDefaultValue:=False)> Public Property Type As Stickertypen
    ''' <summary>
    ''' ValidFrom and ValidTo are nullable, so an open bound is Nothing and is omitted, while any
    ''' set date is written.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)> Public Property ValidFrom As Date?
    <DataMember(EmitDefaultValue:=False)> Public Property ValidTo As Date?
    <DataMember(EmitDefaultValue:=False)> Public Property Value As Integer
    ''' <summary>
    ''' Being a nullable Guid, Nothing and Guid.Empty stay distinct here: only Nothing is omitted,
    ''' while an explicit Guid.Empty is written.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)> Public Property SymbolUID As Guid?
    ''' <summary>
    ''' The icon's raw bytes travel inline, and DataContractSerializer writes a byte array as base64
    ''' text.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)> Public Property SymbolIcon As Byte()
End Class
#End Region

#Region "[RibbonSettingPresets]"
''' <summary>
''' Carries only a setting key, so with Guid.Empty it serializes with no members at all.
''' </summary>
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="RibbonSettingPresets")> Public Class RibbonSettingPresets
    <DataMember(EmitDefaultValue:=False)> Public Property SettingUID As Guid
End Class
#End Region

#Region "[ReadMark]"
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="ReadMark")> Public Class ReadMark
    <DataMember(EmitDefaultValue:=False)> Public Property ReadMarkUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property Note As String
    ''' <summary>
    ''' A ReadAt of Date.MinValue, the Date default, is omitted and reads back as that same value.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)> Public Property ReadAt As Date
    <DataMember(EmitDefaultValue:=False)> Public Property ReadWithProgram As ProgrammIds
    <DataMember(EmitDefaultValue:=False)> Public Property State As LesevermerkAnzeigestatus
    <DataMember(EmitDefaultValue:=False)> Public Property EmploymentUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property EmployeeNickname As String
    <DataMember(EmitDefaultValue:=False)> Public Property EmployeeShortname As String
    <DataMember(EmitDefaultValue:=False)> Public Property LinkUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property LinkType As LesevermerkLinkTypen
End Class
#End Region

#Region "[Symbol]"
''' <summary>
''' Holds one image at four sizes as byte arrays, and any size left as Nothing is omitted.
''' </summary>
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="Symbol")> Public Class Symbol
    <DataMember(EmitDefaultValue:=False)> Public Property SymbolUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property Name As String
    <DataMember(EmitDefaultValue:=False)> Public Property SymbolSmall As Byte()
    <DataMember(EmitDefaultValue:=False)> Public Property SymbolMedium As Byte()
    <DataMember(EmitDefaultValue:=False)> Public Property SymbolLarge As Byte()
    <DataMember(EmitDefaultValue:=False)> Public Property SymbolExtraLarge As Byte()
End Class
#End Region

#Region "[Layout]"
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="Layout")> Public Class Layout
    <DataMember(EmitDefaultValue:=False)> Public Property LayoutUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property IsDeleted As Boolean
    <DataMember(EmitDefaultValue:=False)> Public Property LayoutValue As String
    <DataMember(EmitDefaultValue:=False)> Public Property Name As String
    <DataMember(EmitDefaultValue:=False)> Public Property ProgramId As Integer
End Class
#End Region

#Region "[RibbonSetting]"
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="RibbonSetting")> Public Class RibbonSetting
    <DataMember(EmitDefaultValue:=False)> Public Property SettingUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property LinkUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property LinkType As EinstellungenLinkTypen
    <DataMember(EmitDefaultValue:=False)> Public Property Name As String
    <DataMember(EmitDefaultValue:=False)> Public Property Settings As String
    ''' <summary>
    ''' Overwrites all five contract members, the SettingUID key included, so afterwards this
    ''' instance stands for the same setting as the argument. A Nothing argument leaves it
    ''' unchanged, and the strings are shared by reference, which is harmless because String is
    ''' immutable.
    ''' </summary>
    Sub CopyFrom(ByVal dbSetting As RibbonSetting)
        If dbSetting Is Nothing Then Return
        With dbSetting
            SettingUID = .SettingUID
            LinkUID = .LinkUID
            LinkType = .LinkType
            Name = .Name
            Settings = .Settings
        End With
    End Sub
End Class
#End Region

#Region "[ViewFilter]"
''' <summary>
''' Holds four independent lists of keys and view types, and any list left as Nothing is omitted
''' when serialized.
''' </summary>
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="ViewFilter")> Public Class ViewFilter
    <DataMember(EmitDefaultValue:=False)> Public Property Businesses As IEnumerable(Of Guid)
    <DataMember(EmitDefaultValue:=False)> Public Property Departments As IEnumerable(Of Guid)
    <DataMember(EmitDefaultValue:=False)> Public Property Employments As IEnumerable(Of Guid)
    <DataMember(EmitDefaultValue:=False)> Public Property Types As IEnumerable(Of ViewTypes)
End Class
#End Region

#Region "[Holiday]"
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="Holiday")> Public Class Holiday
    <DataMember(EmitDefaultValue:=False)> Public Property HolidayUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property BusinessUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property Color As Integer
    <DataMember(EmitDefaultValue:=False)> Public Property Day As DateTime
    ''' <summary>
    ''' Tied to a single business through BusinessUID, unlike SpecialDay, which carries lists of
    ''' businesses and departments.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)> Public Property Name As String
End Class
#End Region

#Region "[NewViewData]"
''' <summary>
''' Carries the same payload fields as View (key, type, SerializationType and ViewData) but none of
''' its owner, name, color or ordering fields.
''' </summary>
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="NewViewData")> Public Class NewViewData
    <DataMember(EmitDefaultValue:=False)> Public Property SerializationType As ViewSerializations
    <DataMember(EmitDefaultValue:=False)> Public Property Type As ViewTypes
    <DataMember(EmitDefaultValue:=False)> Public Property ViewData As String
    <DataMember(EmitDefaultValue:=False)> Public Property ViewUID As Guid
End Class
#End Region

#Region "[View]"
''' <summary>
''' Any owner key left as Guid.Empty is omitted when serialized, so a view tied only to a business
''' carries no department or employment element.
''' </summary>
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="View")> Public Class View
    <DataMember(EmitDefaultValue:=False)> Public Property ViewUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property BusinessUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property DepartmentUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property EmploymentUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property Color As Integer
    <DataMember(EmitDefaultValue:=False)> Public Property Name As String
    <DataMember(EmitDefaultValue:=False)> Public Property SerializationType As ViewSerializations
    <DataMember(EmitDefaultValue:=False)> Public Property Shortname As String
    <DataMember(EmitDefaultValue:=False)> Public Property SortId As Integer
    <DataMember(EmitDefaultValue:=False)> Public Property Type As ViewTypes
    <DataMember(EmitDefaultValue:=False)> Public Property ViewData As String
    ''' <summary>
    ''' Copies every contract member except ViewUID, so this instance keeps its own key while taking
    ''' on another view's owner keys, display values, type and payload. For example, copying view B
    ''' into view A leaves A.ViewUID unchanged and sets A.Name to B.Name and A.ViewData to
    ''' B.ViewData. A Nothing view leaves everything as it was.
    ''' </summary>
    Sub CopyFrom(ByVal view As View)
        If view Is Nothing Then Return
        BusinessUID = view.BusinessUID
        DepartmentUID = view.DepartmentUID
        EmploymentUID = view.EmploymentUID
        Color = view.Color
        Name = view.Name
        SerializationType = view.SerializationType
        Shortname = view.Shortname
        SortId = view.SortId
        Me.Type = view.Type
        ViewData = view.ViewData
    End Sub
End Class
#End Region

#Region "[Category]"
<DataContract([Namespace]:="http://www.shiftplanner.example", Name:="Category")> Public Class Category
    <DataMember(EmitDefaultValue:=False)> Public Property CategoryUID As Guid
    <DataMember(EmitDefaultValue:=False)> Public Property Color As Integer
    <DataMember(EmitDefaultValue:=False)> Public Property IsDeleted As Boolean
    <DataMember(EmitDefaultValue:=False)> Public Property Name As String
    <DataMember(EmitDefaultValue:=False)> Public Property Note As String
    <DataMember(EmitDefaultValue:=False)> Public Property ShortName As String
    ''' <summary>
    ''' A SortId of 0 is the Integer default, so it is omitted and reads back as 0.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False)> Public Property SortId As Integer
    <DataMember(EmitDefaultValue:=False)> Public Property Type As KategorieTypen
End Class
#End Region

End Namespace
