' Models one licence box, keyed by serial number and subsystem, with a list of firm-code/user-code
' entries filled through AddEntry. Valid first compares the requested move type with the box's
' allowed move-type flags, then searches the entries; any exception is shown in a message box and
' counts as not valid.
Option Strict On
Option Explicit On
Imports Infragistics.Win
Public Class WibuBox

  Private ReadOnly mstrSerialNumber As String = String.Empty
  Private ReadOnly mintSerialHigh As Integer
  Private ReadOnly mintSerialLow As Integer
  Private ReadOnly mstrServer As String = String.Empty
  Private ReadOnly mSubsystemType As ESubsystemType = ESubsystemType.wkSbUnknown
  Private ReadOnly mEntries As New SortedList(Of Integer, Entry)
  Private ReadOnly mMoveType As Integer
  Public ReadOnly Property Key As String
    Get
      ' Example: serial "123" on wkSbLocal gives "123x1", so one serial on two subsystems yields
      ' two keys.
      Return $"{mstrSerialNumber}x{CInt(mSubsystemType)}"
    End Get
  End Property
  Public Sub New(strSerialNumber As String, intSerialHigh As Integer, intSerialLow As Integer, strServer As String, eSubsystemType As ESubsystemType, MoveType As Integer)
    mstrSerialNumber = strSerialNumber
    mintSerialHigh = intSerialHigh
    mintSerialLow = intSerialLow
    mstrServer = strServer
    mSubsystemType = eSubsystemType
    mMoveType = MoveType
  End Sub

  Public ReadOnly Property SerialNumber() As String
    Get
      Return mstrSerialNumber
    End Get
  End Property

  Public ReadOnly Property SerialHigh() As Integer
    Get
      Return mintSerialHigh
    End Get
  End Property

  Public ReadOnly Property SerialLow() As Integer
    Get
      Return mintSerialLow
    End Get
  End Property

  Public ReadOnly Property MoveType() As Integer
    Get
      Return mMoveType
    End Get
  End Property
  Public Sub AddEntry(Entry As Entry)
    ' Using the current count as key gives keys 0, 1, 2…, so entries iterate in insertion order.
    mEntries.Add(mEntries.Count, Entry)
  End Sub


  Function Valid(intFirmCode As Integer, intUserCodes() As Integer, MoveType As EMoveType) As Boolean

    Try

      ' Fails when some requested flag is missing from the box's flags, unless either side is
      ' wkSbMvAll; e.g. box 1 and request 2 give 1 And 2 = 0, not 2.
      If Not (mMoveType And MoveType) = MoveType And mMoveType <> EMoveType.wkSbMvAll And MoveType <> EMoveType.wkSbMvAll Then
        Return False
      End If

      ' Succeeds on the first entry whose firm code matches and whose user code appears in
      ' intUserCodes.
      For Each Entry As Entry In mEntries.Values
        If intFirmCode = Entry.FirmCode Then
          For Each z In intUserCodes
            If z = Entry.UserCode Then
              Return True
            End If
          Next
        End If
      Next

    Catch ex As Exception
      Dim strEx As String = New Exception("WibuBox Validierung fehlgeschlagen.", ex).ToString
      MessageBox.Show(strEx, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

    Return False

  End Function

  Public Enum ESubsystemType
    wkSbUnknown = 0         '... current access to a hardlock is unknown
    wkSbLocal = 1         '... local access to a hardlock
    wkSbWkLAN = 2         '... remote access to a hardlock (WkLAN)
    wkSbWkNet = 3         '... remote access to a hardlock (WkNet)
    wkSbRmtPgm = 4           '... remote access to a random program encryption number
    wkSbBoxSim = 5           '... BoxSimulation
  End Enum

  Public Enum EMoveType
    wkSbMvNone = 0
    wkSbMvLocal = 1
    wkSbMvWkLAN = 2
    wkSbMvWkNet = 4
    wkSbMvRmtPgm = 8
    ''' <summary>
    ''' Single-bit flags; wkSbMvAll sets all low sixteen bits.
    ''' </summary>
    wkSbMvAll = &HFFFF
  End Enum

End Class
