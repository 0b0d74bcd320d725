' Stores one vote, tying a participant given as a type code plus a Guid to a single poll option
' through OptionUID.
Option Strict On
Option Explicit On


Public Class TerminabstimmungStimmen

    Public Property StimmeUID As Guid 'StimmeUID
    Public Property OptionUID As Guid 'OptionUID
    Public Property TeilnehmerUID As Guid 'TeilnehmerUID
    Public Property TeilnehmerTyp As Integer 'TeilnehmerTyp

    Public Overridable Property TerminabstimmungOptionen As TerminabstimmungOptionen

End Class
