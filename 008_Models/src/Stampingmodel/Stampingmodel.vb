' Defines a stamping model: rounding rules for start, end and break times, how breaks are taken
' into account with a minimum break, and up to four graded break-deduction tiers. The class only
' stores these settings and applies none of them itself.
Imports HumanResourcesEnums

Namespace Stampingmodel

Public Class Stampingmodel
    Public Property ModelId As Guid
    Public Property Id As Integer
    Public Property Name As String
    Public Property ShortName As String
    Public Property SortId As Integer
    Public Property FromRoundingMode As EVonZeitenRunden
    ''' <summary>
    ''' Interval and offset are nullable, so a rounding mode can be stored without them. The same
    ''' pairing repeats for the until and break rounding settings.
    ''' </summary>
    Public Property FromRoundingIntervall As Int32?
    Public Property FromRoundingOff As Int32?
    Public Property UntilRoundingMode As EBisZeitenRunden
    Public Property UntilRoundingIntervall As Int32?
    Public Property UntilRoundingOff As Int32?
    Public Property BreakConsideration As EPausenberücksichtigung
    Public Property MinimumBreak As Int32
    Public Property WorkplaceActivityDestiny As EArbeitsplatzTätigkeitsbestimmung
    Public Property FromBreakRoundingMode As EPausenRunden
    Public Property FromBreakRoundingIntervall As Int32?
    Public Property FromBreakRoundingOff As Int32?

    Public Property UntilBreakRoundingMode As EPausenRunden
    Public Property UntilBreakRoundingIntervall As Int32?
    Public Property UntilBreakRoundingOff As Int32?
    ''' <summary>
    ''' Each of the four tiers pairs a worktime duration with an hour deduction and a percent
    ''' deduction. All of them are nullable, so unused tiers stay Nothing.
    ''' </summary>
    Public Property FirstWorktimeDuration As Double?
    Public Property FirstHourBreakSubtraction As Double?
    Public Property FirstPercentBreakSubtraction As Int32?
    Public Property SecondWorktimeDuration As Double?
    Public Property SecondHourBreakSubtraction As Double?
    Public Property SecondPercentBreakSubtraction As Int32?
    Public Property ThirdWorktimeDuration As Double?
    Public Property ThirdHourBreakSubtraction As Double?
    Public Property ThirdPercentBreakSubtraction As Int32?
    Public Property FourthWorktimeDuration As Double?
    Public Property FourthHourBreakSubtraction As Double?
    Public Property FourthPercentBreakSubtraction As Int32?
    ''' <summary>
    ''' Deleted only marks the model; nothing in this class reacts to it.
    ''' </summary>
    Public Property Deleted As Boolean

End Class


End Namespace
