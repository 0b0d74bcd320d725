' Describes, for one employment, whether a single day of the week is applicable and optionally
' within which time window, using enum types from HumanResourcesEnums. Fields are plain storage
' behind pass-through properties. No checks relate From to Until, or ValidFrom to any other date.
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employment
''' <summary>
''' Modelclass symbolizes an applicability-day
''' </summary>
Public Class ApplicabilityDay

#Region "Declarations"

    'Attributes
    Private _ApplicabilityDayUID As Guid
    Private _EmploymentUID As Guid
    ''' <summary>
    ''' Unlike the employment key above, this reference is nullable, so a day record can exist
    ''' without being tied to an applicability.
    ''' </summary>
    Private _ApplicabilityUID As Nullable(Of Guid)
    Private _IsDefault As ApplicabilityDefault
    ''' <summary>
    ''' Stored as the full Date passed in, time part included; nothing here truncates it to
    ''' midnight, and Nothing is allowed.
    ''' </summary>
    Private _ValidFrom As Nullable(Of Date)
    Private _DayOfWeek As ApplicabilityDayOfWeek
    Private _IsApplicable As ApplicabilityEnum
    ''' <summary>
    ''' From and Until are nullable TimeSpan values, and either can be Nothing on its own. An Until
    ''' earlier than From is not rejected, so From 18:00 with Until 06:00 is stored as given.
    ''' </summary>
    Private _From As Nullable(Of TimeSpan)
    Private _Until As Nullable(Of TimeSpan)

#End Region

#Region "Properties"

    Public Property ApplicabilityDayUID() As Guid
        Get
            Return _ApplicabilityDayUID
        End Get
        Set(ByVal value As Guid)
            _ApplicabilityDayUID = value
        End Set
    End Property

    Public Property EmploymentUID() As Guid
        Get
            Return _EmploymentUID
        End Get
        Set(ByVal value As Guid)
            _EmploymentUID = value
        End Set
    End Property

    ''' <summary>
    ''' Guid of the applicability
    ''' </summary>
    Public Property ApplicabilityUID() As Nullable(Of Guid)
        Get
            Return _ApplicabilityUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _ApplicabilityUID = value
        End Set
    End Property

    Public Property IsDefault() As ApplicabilityDefault
        Get
            Return _IsDefault
        End Get
        Set(ByVal value As ApplicabilityDefault)
            _IsDefault = value
        End Set
    End Property

    Public Property ValidFrom() As Nullable(Of Date)
        Get
            Return _ValidFrom
        End Get
        Set(ByVal value As Nullable(Of Date))
            _ValidFrom = value
        End Set
    End Property

    Public Property DayOfWeek() As ApplicabilityDayOfWeek
        Get
            Return _DayOfWeek
        End Get
        Set(ByVal value As ApplicabilityDayOfWeek)
            _DayOfWeek = value
        End Set
    End Property

    Public Property IsApplicable() As ApplicabilityEnum
        Get
            Return _IsApplicable
        End Get
        Set(ByVal value As ApplicabilityEnum)
            _IsApplicable = value
        End Set
    End Property

    Public Property From() As Nullable(Of System.TimeSpan)
        Get
            Return _From
        End Get
        Set(ByVal value As Nullable(Of System.TimeSpan))
            _From = value
        End Set
    End Property

    Public Property Until() As Nullable(Of System.TimeSpan)
        Get
            Return _Until
        End Get
        Set(ByVal value As Nullable(Of System.TimeSpan))
            _Until = value
        End Set
    End Property

#End Region

End Class

End Namespace
