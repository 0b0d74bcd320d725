Namespace Infoboard
''' <summary>
''' Flat task record; nothing here checks that the copied business, department and state names still
''' match their keys.
''' </summary>
Public Class Task
    Public Property TaskUID As System.Guid

    Public Property Color As Integer
    ''' <summary>
    ''' Nullable, so a task may have no deadline; sorting or comparing by date must handle Nothing.
    ''' </summary>
    Public Property Deadline As Date?
    ''' <summary>
    ''' Nothing means no editor is set.
    ''' </summary>
    Public Property EditorUID As System.Guid?
    Public Property Text As String
    Public Property Title As String

    'this properties are added with Bussiness and DepartmentName for specialised search in infoboard
    Public Property BusinessUID As Guid
    Public Property BusinessName As String
    Public Property DepartmentUID As Guid
    Public Property DepartmentName As String

    'this properties are neccessary to get the state for a task in the current language, to add new options like "approved" or "deleted"
    Public Property StateUID As System.Guid?
    ''' <summary>
    ''' Raw image bytes, unchecked here, and may be Nothing.
    ''' </summary>
    Public Property StateIcon As Byte()
    ''' <summary>
    ''' Dieser Name entspricht der Langfassung.
    ''' </summary>
    Public Property StateName As String
    ''' <summary>
    ''' Dieser Wert ermöglicht eine interne Bennung für die Aufgabe. Die Reihenfolge der Zustände sollte nicht geändert werden.
    ''' </summary>
    Public Property StateInternal As HumanResourcesEnums.AufgabenStatusInternals
End Class

''' <summary>
''' One notice-board tile. The seven weekday flags are independent, and nothing here enforces that
''' DisplayStart precedes DisplayEnd.
''' </summary>
Public Class InfoItem
    Public Property InfoItemUID As System.Guid

    Public Property BusinessUID As System.Guid
    Public Property DepartmentUID As System.Guid

    ''' <summary>
    ''' Only this date is nullable; DisplayStart and DisplayEnd read as DateTime.MinValue when never
    ''' set.
    ''' </summary>
    Public Property Day As Date?
    Public Property DisplayEnd As Date
    Public Property DisplayStart As Date
    Public Property DisplayMondays As Boolean
    Public Property DisplayTuesdays As Boolean
    Public Property DisplayWednesdays As Boolean
    Public Property DisplayThursdays As Boolean
    Public Property DisplayFridays As Boolean
    Public Property DisplaySaturdays As Boolean
    Public Property DisplaySundays As Boolean
    Public Property Icon As Integer
    Public Property IsHot As Boolean
    Public Property LayoutBackColor As Integer
    Public Property LayoutBorderColor As Integer
    Public Property LayoutBorderSize As Integer
    Public Property LayoutForeColor As Integer
    Public Property LayoutSize As Integer
    Public Property LinkContent As String
    Public Property LinkDirectory As String
    Public Property LinkType As HumanResourcesEnums.EKachelLinkTyp
    Public Property SortId As Integer

    ''' <summary>
    ''' Starts as Nothing rather than an empty sequence, so check before enumerating.
    ''' </summary>
    Public Property Frames As IEnumerable(Of InfoItemFrame)

    'corresponds to kachelgruppen table. only the most important columns will be used
    Public Property GroupUID As System.Guid
    Public Property GroupColor As Integer
    Public Property GroupName As String
    Public Property GroupSortId As Integer

End Class

Public Class InfoItemFrame
    Public Property FrameUID As System.Guid

    Public Property ItemUID As System.Guid

    Public Property AnimationMode As HumanResourcesEnums.EKachelAnimation
    Public Property DefaultImage As String
    Public Property DisplayDuration As Integer
    Public Property FontSize As Double
    Public Property IsBold As Boolean
    Public Property IsItalic As Boolean
    Public Property IsUnderlined As Boolean
    Public Property IsStrikedThrough As Boolean
    Public Property SortId As Integer
    Public Property Subtitle As String
    Public Property Title As String
    Public Property Text1 As String
    Public Property Text2 As String
End Class
End Namespace
