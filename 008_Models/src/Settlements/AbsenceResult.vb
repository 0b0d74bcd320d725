' Holds one absence together with the value a settlement model gave it. The full constructor
' copies the absence's id, day and type details and the model's value type, so the result can be
' read without the absence or model objects. The parameterless constructor leaves every property
' at its default.
Imports HumanResourcesEnums

Namespace Settlements

    Public Class AbsenceResult

#Region "Absence Information"

        Sub New()

        End Sub

        Public Sub New(absence As Absence, model As SettlementModel, value As Decimal)
            AbsenceId = absence.Id
            AbsenceDay = absence.Day

            AbsenceTypeColor = absence.TypeColor
            AbsenceTypeExportId = absence.TypeExportId
            AbsenceTypeExportName = absence.TypeExportName
            AbsenceTypeShortname = absence.TypeShortname
            AbsenceTypeType = absence.Type

            ModelValueType = model.ValueType
            ' Me is needed because the parameter value hides the Value property of the same name.
            Me.Value = value
        End Sub

        Public Property AbsenceId As Guid
        Public Property AbsenceDay As DateTime
        Public Property AbsenceTypeColor As Integer
        Public Property AbsenceTypeExportId As Integer?
        Public Property AbsenceTypeExportName As String
        Public Property AbsenceTypeShortname As String
        Public Property AbsenceTypeType As FehlgrundTyp

#End Region

#Region "Settlement Information"

        Public Property Value As Decimal
        Public Property ModelValueType As AbrechnungsmodellWerteTypen

#End Region

    End Class

End Namespace
