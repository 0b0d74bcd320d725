' Stand-in for the Windows telephony library TAPI 3 (a COM library, not to be had here). This
' machine has no telephone lines: the address list stays empty, so no call is ever placed.
Namespace TAPI3Lib

    Public Interface ITCollection
        Inherits IEnumerable
    End Interface

    Public Interface ITBasicCallControl
        Sub Connect(fSync As Boolean)
    End Interface

    Public Interface ITAddress
        ReadOnly Property AddressName As String
        Function CreateCall(pDestAddress As String, lAddressType As Integer, lMediaTypes As Integer) As ITBasicCallControl
    End Interface

    Public Class TAPIClass

        Private ReadOnly _addresses As New AddressCollection

        Public Sub Initialize()
        End Sub

        Public ReadOnly Property Addresses As Object
            Get
                Return _addresses
            End Get
        End Property

        Private Class AddressCollection
            Implements ITCollection

            Private ReadOnly _lines As New List(Of ITAddress)

            Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return _lines.GetEnumerator()
            End Function
        End Class

    End Class

End Namespace
