' Derives two values from a registration or serial number record. GetProgramId reads the first
' dash-separated part of Number as a program id. GetVersionString turns the integer Version into a
' dotted string. GetVersionString calls GetProgramId to decide where the dot goes, so both Number
' and Version shape the result.
Namespace CustomerManagement
    ''' <summary>
    ''' Auswertung von Registrierungs/Seriennummern
    ''' </summary>
    Public Class Serialnumber
        Public Property Id As Guid
        Public Property Check As Integer
        Public Property Net As Integer
        Public Property Number As String
        Public Property Type As Integer
        Public Property Version As Integer

        Private versionString As String = Nothing

        Public Function GetProgramId() As HumanResourcesEnums.ProgrammIds
            ' Bei Add-In Seriennummern kann es sein, dass hier keine Integer-Zahl vorliegt, daher einen Check einbauen
            Dim _ProgramId As String = Number?.Split("-").FirstOrDefault()
            ' A blank or non-numeric first part, such as in some add-in numbers, returns Unknown
            ' rather than failing the conversion.
            If String.IsNullOrWhiteSpace(_ProgramId) OrElse Not IsNumeric(_ProgramId) Then
                Return HumanResourcesEnums.ProgrammIds.Unknown
            End If

            ' The numeric string is converted straight to the enum, without checking that it
            ' matches a defined member.
            Return CType(_ProgramId, HumanResourcesEnums.ProgrammIds)
        End Function

        Public Function GetVersionString() As String
            If versionString IsNot Nothing Then Return versionString

            ' A single digit is returned unchanged, e.g. 7 gives "7".
            If Version < 10 Then
                Return Version.ToString
            Else
                Dim rm As New Text.StringBuilder
                Dim _VersionNumber As Integer = Version
                ' Rebuilds the digits left to right, e.g. 123 gives "123".
                Do While _VersionNumber > 0
                    rm.Insert(0, _VersionNumber Mod 10)
                    _VersionNumber = Math.Floor(_VersionNumber / 10)
                Loop

                ' For LohnManager with 123 the dot goes after two digits, "12.3". Otherwise it
                ' gives "1.23", and 45 gives "4.5". Exactly 100 gives "1.00".
                If GetProgramId() = HumanResourcesEnums.ProgrammIds.LohnManager AndAlso Version > 100 Then
                    rm.Insert(2, ".")
                Else
                    rm.Insert(1, ".")
                End If

                Return rm.ToString
            End If
        End Function

    End Class
End Namespace
