' Describes one bucket with a linked item, names, a sort position and a color. Wrapper properties
' expose the stored integers as Decimal and Color.
Namespace ScrumBuckets
    Public Class Bucket
        Public Property BucketUID As Guid
        Public Property LinkTyp As HumanResourcesEnums.ScrumBucketLinkTypen
        Public Property LinkUID As Guid
        Public Property LinkName As String
        Public Property LinkIcon As Byte()
        Public Property Name As String
        Public Property ShortName As String
        Public Property SortID() As Integer
        Public Property DecimalSortID() As Decimal
            Get
                Return New Decimal(Me.SortID)
            End Get
            Set(ByVal Value As Decimal)
                ' Convert.ToInt32 rounds halves to even, so 2.5 stores 2 and 3.5 stores 4; values
                ' outside Int32 throw OverflowException.
                If Not Object.Equals(Me.SortID, Convert.ToInt32(Value)) Then
                    SortID = Convert.ToInt32(Value)
                End If
            End Set
        End Property

        Public Property Color As Integer
        Public Property ColorColor As System.Drawing.Color
            Get
                Return System.Drawing.Color.FromArgb(Me.Color)
            End Get
            Set(ByVal Value As System.Drawing.Color)
                ' Only the ARGB integer is kept, so a named color reads back unnamed.
                If Not Object.Equals(Value.ToArgb, Me.Color) Then
                    Me.Color = Value.ToArgb
                End If
            End Set
        End Property

        Public Property Info As String

    End Class
End Namespace
