Imports HumanResourcesEnums

Namespace Analysis.BusinessDiary

    ''' <summary>
    ''' One staff mood rating for a business and day. Value is not range-checked here, and Foto
    ''' holds raw image bytes that may be Nothing.
    ''' </summary>
    Public Class UpDown

#Region "Properties"

        ''' <summary>
        ''' FIBU-UpDown / UID
        ''' </summary>
        Public Property UpDownUID As Guid

        ''' <summary>
        ''' FIBU-UpDown / EmploymentUID
        ''' </summary>
        Public Property EmploymentUID As Guid

        ''' <summary>
        ''' FIBU-UpDown / BusinessUID
        ''' </summary>
        Public Property BusinessUID As Guid

        ''' <summary>
        ''' FIBU-UpDown / NickName
        ''' </summary>
        Public Property Nickname As String

        ''' <summary>
        ''' FIBU-UpDown / Foto
        ''' </summary>
        Public Property Foto As Byte()

        ''' <summary>
        ''' FIBU-UpDown / Value
        ''' </summary>
        Public Property Value As Integer

        ''' <summary>
        ''' FIBU-UpDown / Day
        ''' </summary>
        Public Property Day As Date

        ''' <summary>
        ''' FIBU-UpDown / Note
        ''' </summary>
        Public Property Note As String

        ''' <summary>
        ''' HR-UpDown
        ''' </summary>
        Public Property VisibilityLevel As Sichtbarkeitslevel

#End Region 'Properties

    End Class

End Namespace
