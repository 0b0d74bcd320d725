' Describes a factory for the business diary: name, post code, color, stock numbers, opening times
' and thresholds.
Namespace Analysis.BusinessDiary
    Public Class FactoryInfo
        Public Property Name As String
        Public Property PostCode As String
        Public Property Stocks As List(Of Integer)
        Public Property Color As Integer
        Public Property OpenTimes As List(Of OpenTime)
        Public Property Thresholds As List(Of Threshold)
    End Class
End Namespace
