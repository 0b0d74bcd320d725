' Lists RTF template folders and files. GetTemplateFolders yields RtfTemplatePath values that
' GetTemplates takes to list one folder's files, while GetTemplatePaths returns files without any
' folder argument.
Imports System.Collections.Generic
Imports Models.Common

Namespace Common.Commands
    Public Interface IGetRtfTemplatesCommand

        Function GetTemplateFolders() As IEnumerable(Of RtfTemplatePath)

        Function GetTemplatePaths() As IEnumerable(Of RtfTemplateFile)

        Function GetTemplates(ByVal path As RtfTemplatePath) As IEnumerable(Of RtfTemplateFile)

    End Interface
End Namespace
