Namespace CustomerManagement
  ''' <summary>
  ''' The serial numbers of a customer; CheckStateValues is the result of checking one activation
  ''' code, in the numbering of the licence check.
  ''' </summary>
  Public Class CustomerSerialnumbersViewModel

    Public Enum CheckStateValues
      OK = 0
      CodeExpired = 1
      NoCode = 2
      NoBox = 3
      NoWibuKeySystem = 4
      IncorrectCode = 5
      IncorrectProgID = 6
      DifferentProgID = 7
      IncorrectClientID = 8
      DifferentClientID = 9
      IncorrectUserMode = 10
      DifferentUserMode = 11
      IncorrectProgVersion = 12
      DifferentProgVersion = 13
      IncorrectBoxKey = 14
      DifferentBoxKey = 15
      IncorrectCreateDate = 16
      IncorrectExpireDate = 17
      IncorrectCheck = 18
      IncorrectCheckSum = 19
      IncorrectSerialNumber = 20
    End Enum

  End Class
End Namespace
