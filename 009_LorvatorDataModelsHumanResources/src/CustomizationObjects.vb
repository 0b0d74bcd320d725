' Data class for customization objects that can refer to other objects of the same type, through a
' stored parent Guid, a collection and a single reference. It also links to role entries and holds
' no logic beyond setting up empty collections.
Imports System
Imports System.Collections.Generic

Public Class CustomizationObjects
    ''' <summary>
    ''' Both collections start as empty HashSets, so items can be added without a null check;
    ''' CustomizationObjects2 is left unset.
    ''' </summary>
    Public Sub New()
        Me.CustomizationObjects1 = New HashSet(Of CustomizationObjects)()
        Me.FST_Rollen_CustomizationObjects = New HashSet(Of FST_Rollen_CustomizationObjects)()
    End Sub

    Public Property CustomizationObjectUID As Guid
    ''' <summary>
    ''' This is a non-nullable Guid, so it is never Nothing and stays Guid.Empty until it is
    ''' assigned.
    ''' </summary>
    Public Property CustomizationObjectUIDParent As Guid
    Public Property ProgId As Integer
    Public Property Id As Integer
    Public Property Typ As Integer
    Public Property Bezeichnung As String
    Public Property SortId As Integer
    Public Property HelpId As Integer
    Public Property ToolTipTitel As String
    Public Property ToolTipDescription As String
    Public Property Hinweis As String
    Public Property SichtbarInAdministration As Boolean
    Public Property DefaultSichtbarkeit As Boolean

    Public Overridable Property CustomizationObjects1 As ICollection(Of CustomizationObjects)
    Public Overridable Property CustomizationObjects2 As CustomizationObjects
    Public Overridable Property FST_Rollen_CustomizationObjects As ICollection(Of FST_Rollen_CustomizationObjects)
End Class
