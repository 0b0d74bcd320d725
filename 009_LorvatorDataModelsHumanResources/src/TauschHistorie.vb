' Records one swap on a plan from an old to a new Beschäftigung. A required release block is
' followed by optional change and permission blocks whose nullable fields stay Nothing until they
' are filled.
Option Strict On
Option Explicit On


Public Class TauschHistorie

    Public Property TauschUID As Guid 'TauschUID
    Public Property PlanUID As Guid 'PlanUID
    Public Property BeschäftigungUIDAlt As Guid 'BeschäftigungUIDAlt
    Public Property BeschäftigungUIDNeu As Guid 'BeschäftigungUIDNeu
    Public Property Notiz As String 'Notiz
    ''' <summary>
    ''' Date is a value type, so an unset release time reads as Date.MinValue rather than Nothing.
    ''' </summary>
    Public Property FreigabeZeit As Date 'FreigabeZeit
    Public Property FreigabeProgId As Integer 'FreigabeProgId
    Public Property ÄnderungNotiz As String 'ÄnderungNotiz
    Public Property ÄnderungZeit As Date? 'ÄnderungZeit
    Public Property ÄnderungBenutzerUID As Guid? 'ÄnderungBenutzerUID
    Public Property ÄnderungBeschäftigungUID As Guid? 'ÄnderungBeschäftigungUID
    Public Property ÄnderungProgId As Integer? 'ÄnderungProgId
    Public Property ErlaubnisBenutzerUID As Guid? 'ErlaubnisBenutzerUID
    Public Property ErlaubnisBeschäftigungUID As Guid? 'ErlaubnisBeschäftigungUID
    Public Property ErlaubnisZeit As Date? 'ErlaubnisZeit

    ''' <summary>
    ''' There are four ADR_Beschäftigungen and two FST_Benutzer navigations, matching the four
    ''' Beschäftigung keys and two Benutzer keys above. The numeric suffixes do not show which key
    ''' each navigation follows.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen2 As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen3 As ADR_Beschäftigungen
    Public Overridable Property FST_Benutzer As FST_Benutzer
    Public Overridable Property FST_Benutzer1 As FST_Benutzer
    Public Overridable Property Pläne As Pläne

End Class
