''' <summary>
''' Module speichert die einzelnen Module und Versionen durchzählen
''' </summary>
Public Class ModulInfo

    ''' <summary>
    ''' uid
    ''' </summary>
    Public Property UID As System.Guid

    ''' <summary>
    ''' Modul ID
    ''' </summary>
    Public Property Id As Integer

    ''' <summary>
    ''' modulBezeichnung
    ''' </summary>
    Public Property Bezeichnung As String

    ''' <summary>
    ''' version
    ''' </summary>
    Public Property Version As Integer
End Class
