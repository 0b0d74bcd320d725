Imports HumanResourcesEnums

Namespace Solrotro.Companyboard

    ''' <summary>
    ''' One way to reach an employee; Name is a free label, while Type classifies the kind of
    ''' contact.
    ''' </summary>
    Public Class ContactWay

        Public Property ContactWayId As Guid

        ''' <summary>
        ''' e.g. "Home" or "Work"
        ''' </summary>
        Public Property Name As String

        ''' <summary>
        ''' Value of contact way, eg. the email address
        ''' </summary>
        Public Property Value As String

        ''' <summary>
        ''' Phone, mail or social
        ''' </summary>
        Public Property Type As KontaktTypen
    End Class
End Namespace
