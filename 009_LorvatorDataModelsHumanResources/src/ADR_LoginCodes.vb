''' <summary>
''' Bundles settings for a BeschäftigungUID: boolean switches, plain Integer codes such as Art and
''' Gültigkeitsbereich, and string fields. No property validates its value, so any range or format
''' rule must be kept by callers. BenutzerUID is nullable while BeschäftigungUID is not, so a record
''' may lack an FST_Benutzer link. FingerPosition0 through FingerPosition9 are ten separate
''' properties, so code handling all of them must name each.
''' </summary>
Public Class ADR_LoginCodes

    Public Property LoginCodeUID As System.Guid

    Public Property BeschäftigungUID As System.Guid

    Public Property Aktiv As Boolean

    Public Property LoginCode As String

    Public Property Art As Integer

    Public Property AutoBeginn As Boolean

    Public Property AutoEnde As Boolean

    Public Property Anzeigedauer As Integer

    Public Property Fotozeitpunkt As Integer

    Public Property Dienstgang As Integer

    Public Property Tauschen As Integer

    Public Property ManagerCenter As Boolean

    Public Property Gültigkeitsbereich As Integer

    Public Property Benutzer As String

    Public Property Benutzerpasswort As String

    Public Property FingerPosition0 As String

    Public Property FingerPosition1 As String

    Public Property FingerPosition2 As String

    Public Property FingerPosition3 As String

    Public Property FingerPosition4 As String

    Public Property FingerPosition5 As String

    Public Property FingerPosition6 As String

    Public Property FingerPosition7 As String

    Public Property FingerPosition8 As String

    Public Property FingerPosition9 As String

    Public Property WebPasswort As String

    Public Property BenutzerUID As System.Guid?

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property FST_Benutzer As FST_Benutzer

End Class
