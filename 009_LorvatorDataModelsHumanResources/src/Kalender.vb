''' <summary>
''' Carries one date together with calendar attributes derived from it: year, month, day, quarter,
''' week number with its start and end dates, first and last days of the month and quarter, and
''' counts of calendar days and working days in total, remaining and elapsed. The class only stores
''' values; nothing is computed or checked here, so whoever fills an instance must keep every field
''' consistent with Datum. Yes/no facts such as IstWerktag, IstSchaltjahr and IstLetzterTagImMonat
''' are typed Integer rather than Boolean, so readers test them numerically. JahrKW, JahrMonat and
''' JahrQuartal hold combined period labels as text, whose format is decided wherever they are
''' filled.
''' </summary>
Public Class Kalender

        Public Property Datum() As Date

        Public Property Jahr() As Integer

        Public Property Monat() As Integer

        Public Property Tag() As Integer

        Public Property Quartal() As Integer

        Public Property KW() As Integer

        Public Property KWStart() As Date

        Public Property KWEnde() As Date

        Public Property IstGanzeKWImGleichenMonat() As Integer

        Public Property ErsterTagImMonat() As Date

        Public Property LetzterTagImMonat() As Date

        Public Property IstLetzterTagImMonat() As Integer

        Public Property ErsterTagImQuartal() As Date

        Public Property LetzterTagImQuartal() As Date

        Public Property IstLetzterTagImQuartal() As Integer

        Public Property Wochentag() As Integer

        Public Property Monatswoche() As Integer

        Public Property Quartalswoche() As Integer

        Public Property TageImMonat() As Integer

        Public Property VerbleibendeMonatstage() As Integer

        Public Property WerktageImMonat() As Integer

        Public Property VerbleibendeWerktageImMonat() As Integer

        Public Property VerstricheneWerktageImMonat() As Integer

        Public Property TageImQuartal() As Integer

        Public Property VerbleibendeQuartalstage() As Integer

        Public Property VerstricheneQuartalstage() As Integer

        Public Property WerktageImQuartal() As Integer

        Public Property VerbleibendeWerktageImQuartal() As Integer

        Public Property VerstricheneWerktageImQuartal() As Integer

        Public Property TagDesJahres() As Integer

        Public Property VerbleibendeJahrestage() As Integer

        Public Property IstWerktag() As Integer

        Public Property IstSchaltjahr() As Integer

        Public Property Wochentagsname() As String

        Public Property XteWochentagsnameImMonat() As Integer

        Public Property XteWochentagsnameImQuartal() As Integer

        Public Property XteWochentagsnameImJahr() As Integer

        Public Property Monatsname() As String

        Public Property JahrKW() As String

        Public Property JahrMonat() As String

        Public Property JahrQuartal() As String

End Class
