' Holds the descriptive and state values shared by element classes: caption, description, name,
' install date, a numeric health code and a textual status. HealthState and Status each have an
' XML-ignored enum view over the same stored value. As a result, XML carries only the raw UShort
' and string. StatusAsEnum parses the stored text on every read.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

<CLSCompliant(False)>
Public Class CIM_ManagedSystemElement

    ''' <summary>
    ''' Codes step by 5, so a stored value such as 12 has no name. It still reads back through
    ''' HealthStateAsEnum, as an unnamed value.
    ''' </summary>
    Public Enum HealthStateEnum As UShort ' Values of the HealthState property
        Unknown = 0
        OK = 5
        DegradedWarning = 10
        MinorFailure = 15
        MajorFailure = 20
        CriticalFailure = 25
        NonRecoverableError = 30
    End Enum
    Enum StatusEnum As Integer ' Values of the Status property
        OK = 0
        [Error] = 1
        Degraded = 2
        Unknown = 3
        PredFail = 4
        Starting = 5
        Stopping = 6
        Service = 7
        Stressed = 8
        NonRecover = 9
        NoContact = 10
        LostComm = 11
    End Enum

    Private _Caption As String
    Private _Description As String
    Private _HealthState As UShort
    Private _InstallDate As Date
    Private _Name As String
    Private _Status As String


    Public Property Caption As String
        Set(value As String)
            _Caption = value
        End Set
        Get
            Return _Caption
        End Get
    End Property

    Public Property Description As String
        Set(value As String)
            _Description = value
        End Set
        Get
            Return _Description
        End Get
    End Property

    Public Property HealthState As UShort
        Set(value As UShort)
            _HealthState = value
        End Set
        Get
            Return _HealthState
        End Get
    End Property
    <Xml.Serialization.XmlIgnore>
    Public Property HealthStateAsEnum As HealthStateEnum
        Set(value As HealthStateEnum)
            Me.HealthState = value
        End Set
        Get
            Return Me.HealthState
        End Get
    End Property

    Public Property InstallDate As Date
        Set(value As Date)
            _InstallDate = value
        End Set
        Get
            Return _InstallDate
        End Get
    End Property

    Public Property Name As String
        Set(value As String)
            _Name = value
        End Set
        Get
            Return _Name
        End Get
    End Property

    Public Property Status As String
        Set(value As String)
            _Status = value
        End Set
        Get
            Return _Status
        End Get
    End Property
    <Xml.Serialization.XmlIgnore>
    Public Property StatusAsEnum As StatusEnum
        Set(value As StatusEnum)
            ' Stores the member name, so PredFail is saved as "PredFail" and the getter can parse
            ' it back.
            Me.Status = value.ToString
        End Set
        Get
            Try
                ' Spaces are removed first, so "Pred Fail" parses as PredFail. A numeric string
                ' such as "2" parses as Degraded. Matching is case-sensitive, so "ok" fails. A
                ' null Status throws at Replace and ends up in the Catch.
                Return [Enum].Parse(GetType(StatusEnum), Me.Status.Replace(" ", ""))
            Catch ex As Exception
                ' Every failed read shows a modal dialog on the calling thread and then returns
                ' Error instead of rethrowing. Callers cannot tell a real Error from a parse
                ' failure.
                MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return StatusEnum.Error
            End Try
        End Get
    End Property

End Class
