Namespace Reports
  ''' <summary>
  ''' Holds settings only; nothing here checks that Name or CustomExporterName is set, or that
  ''' ProviderId differs from Guid.Empty.
  ''' </summary>
  Public Class ExportProvider
    ''' <summary>
    ''' Die Projekt-Identifikation
    ''' </summary>
    Public Property ProviderId As Guid
    ''' <summary>
    ''' Projektname, so wie ihn der Anwender konfiguriert hat
    ''' </summary>
    Public Property Name As String
    ''' <summary>
    ''' Provider-Tag, zum schnellen Abrufen der Provider-Typs
    ''' </summary>
    Public Property Typ As ExportProviderTyp
    ''' <summary>
    ''' Sofern ein benutzerdefinierter Exporter genutzt werden soll, enthält die Eigenschaft
    ''' dessen Namen. Ist der Wert auf "Nothing" gesetzt, wird der mitgelieferte Standard-Exporter
    ''' des Anbieters genutzt.
    ''' </summary>
    Public Property CustomExporterName As String
  End Class
End Namespace
