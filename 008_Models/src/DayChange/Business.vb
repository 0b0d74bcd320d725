Option Strict On
Imports HumanResourcesEnums

Namespace DayChange

    ''' <summary>
    ''' Model für das Verkaufparameter Table
    ''' </summary>
    Public Class Business

        ''' <summary>
        ''' Ein jeder Datensatz verfügt über einen eindeutigen Schlüssel 
        ''' somit wird erreicht das eine eindeutig Aussage auf den Datensatz getroffen werden kann.
        ''' auch stehen diese "Numbers" nie selbst zufällig zur Verfügung.
        ''' </summary>
        ''' <value>Ein UniqueIdentifier</value>
        ''' <returns>A UniqueIdentifier</returns>
        ''' <remarks>Der UniqueIdentifier sollte auch der Member id des Objektes sein</remarks>
        Public Property BusinessUID As Guid


        Public Property LongName As String
        Public Property ShortName As String
        Public Property Color As Integer
        ''' <summary>
        ''' Nothing here limits this to one day; a TimeSpan may be negative or longer than 24 hours,
        ''' so callers must check the range.
        ''' </summary>
        Public Property DayChangeTime As TimeSpan
        Public Property DayChangeTyp As Tageswechseltypen

    End Class

End Namespace
