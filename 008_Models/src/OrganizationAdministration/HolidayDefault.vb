Imports HumanResourcesEnums

Namespace OrganizationAdministration
    ''' <summary>
    ''' A default for how leave is calculated. Company, business and department are all nullable, so
    ''' a record may leave any of them unset.
    ''' </summary>
    Public Class HolidayDefault

#Region "Properties"

        ''' <summary> 
        '''  Standard ID 
        ''' </summary> 	 
        Public Property DefaultUID As Guid

        ''' <summary> 
        '''  Eigenes Unternehmen 
        ''' </summary> 	 
        Public Property CompanyUID As Guid?

        ''' <summary> 
        '''  Geschäftsstelle 
        ''' </summary> 	 
        Public Property BusinessUID As Guid?

        ''' <summary> 
        '''  Abteilung 
        ''' </summary> 	 
        Public Property DepartmentUID As Guid?

        ''' <summary> 
        '''  Beschreibung 
        ''' </summary> 	 
        Public Property Description As String

        ''' <summary> 
        '''  Berechnungsart 
        ''' </summary> 	 
        Public Property Type As UrlaubsberechnungsbasisEnum

#End Region

    End Class

End Namespace
