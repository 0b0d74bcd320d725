' Creates or edits SmartDocx templates for a data source type, either returning the template bytes
' to the caller or working with files, the edit variants starting from an existing template.
Namespace SmartDocxManagement
    Public Interface IEditSmartDocxCommand

        Function CreateSmartDocx(type As HumanResourcesEnums.SmartDocxDataSourceTyp) As Byte()

        Function EditSmartDocx(Template As Byte(), type As HumanResourcesEnums.SmartDocxDataSourceTyp) As Byte()

        Sub CreateSmartDocxAsFile(type As HumanResourcesEnums.SmartDocxDataSourceTyp)

        Sub EditSmartDocxAsFile(Template As String, type As HumanResourcesEnums.SmartDocxDataSourceTyp)

    End Interface
End Namespace
