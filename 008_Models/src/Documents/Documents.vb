Imports System.IO
Imports HumanResourcesEnums

Namespace Documents

    ''' <summary>
    ''' Refers to its base folder by an Integer, while File and the IO classes use the BaseFolderUID
    ''' Guid.
    ''' </summary>
    Public Class BaseFolderFile
        Public Property BaseFolder As Integer
        Public Property Description As String
        Public Property DocumentPath As String
    End Class

    ''' <summary>
    ''' Plain data holder. BaseFolderUID and BaseFolderName are set separately, and nothing here
    ''' keeps them in step.
    ''' </summary>
    Public Class File
        ''' <summary>
        ''' Dateiname
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FileName As String
        ''' <summary>
        ''' Lokaler Pfad zur Datei (C:/Dateien/datei.txt)
        '''
        ''' kann als Navigationspfad in <see cref="LocalDirectory"></see> vewendet werden.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LocalPath As String
        ''' <summary>
        ''' Dateiendung
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Extension As String
        ''' <summary>
        ''' Ordnerpfad (Dateien/Periode1/)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Directory As String
        ''' <summary>
        ''' GUID der <see cref="Basefolder"></see>, in der die Datei gespeichert ist.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property BaseFolderUID As Guid
        ''' <summary>
        ''' Name der <see cref="Basefolder"></see>, in der die Datei gespeichert ist.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property BaseFolderName As String
    End Class

    ''' <summary>
    ''' Ein Template Ordner
    ''' </summary>
    ''' <remarks>Enthält Pfad zum Ordner und die enthaltenen Templates</remarks>
    Public Class BaseFolder
        ''' <summary>
        ''' UniqueID des Vorlagen Ordners
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property BaseFolderUID As Guid
        ''' <summary>
        ''' StandardPfad zum Basisordner ("M:\FileShare\")
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DefaultPath As String
        ''' <summary>
        ''' Name des Basisordner; 'Mitarbeiter-Stammdaten'
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Name As String
        ''' <summary>
        ''' Nummer des Basisordners
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Number As Integer

        ''' <summary>
        ''' Zugewiesene Funktionen
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property AssignedFunctions As List(Of HumanResourcesEnums.BasisordnerFunktionen)


        ''' <summary>
        ''' Setzt oder liefert den lokalen Pfad für einen Client
        ''' 
        ''' <para>Beinhaltet StammPfad und LocalPath</para>
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LocalPath As String
        ''' <summary>
        ''' True, wenn ein Lokaler Pfad für den Client verfügbar ist
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LocalPathAvailable As Boolean

        ''' <summary>
        ''' New base folders default to LocalFileSytem unless set. LocalBasefolderFile and
        ''' DocumentBase copy this value when base folder data is applied.
        ''' </summary>
        Public Property StoreType As HumanResourcesEnums.BasefolderStoreType = BasefolderStoreType.LocalFileSytem

        Public Sub New()
            ' AssignedFunctions is never Nothing after construction, so callers can add to it
            ' without a check. The setter can still replace the list with Nothing.
            AssignedFunctions = New List(Of BasisordnerFunktionen)
        End Sub
    End Class

End Namespace
