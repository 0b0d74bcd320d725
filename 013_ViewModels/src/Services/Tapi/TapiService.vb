' Lists telephony address names through TAPI 3 and places a call on one chosen by name. The
' constructor initializes the TAPI object, so later calls assume it is ready. CreateCall finds the
' address again by name through GetLine and returns quietly when the name is blank or matches
' nothing.
Namespace Services.Tapi
Public Class TapiAddress
    Public Address As String
End Class

Public Class TAPIService
    Dim tapi As New TAPI3Lib.TAPIClass()
    
    Public Sub New()
        tapi.Initialize()
    End Sub
    Public Function GetAddressLines() As IList(Of TapiAddress)
        Dim addresses As New List(Of TapiAddress)
        For Each item As TAPI3Lib.ITAddress In CType(tapi.Addresses, TAPI3Lib.ITCollection)

            addresses.Add(New TapiAddress With {.Address = item.AddressName})

        Next
        Return addresses
    End Function
    Public Sub CreateCall(number As String, address As TapiAddress)
        If String.IsNullOrWhiteSpace(address.Address) Then Exit Sub

        Dim line = GetLine(address)

        If line Is Nothing Then Exit Sub

        Dim newCall As TAPI3Lib.ITBasicCallControl = line.CreateCall(number, 1, 8)
        ' False connects asynchronously, so this returns without waiting for the call to connect.
        newCall.Connect(False)

    End Sub

    Private Function GetLine(address As TapiAddress) As TAPI3Lib.ITAddress
        For Each item As TAPI3Lib.ITAddress In CType(tapi.Addresses, TAPI3Lib.ITCollection)
            ' This comparison is ordinal and case-sensitive, so names must match exactly.
            If String.Equals(item.AddressName, address.Address) Then
                Return item
            End If
        Next
        Return Nothing
    End Function
End Class
End Namespace
