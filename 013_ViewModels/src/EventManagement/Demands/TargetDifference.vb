' Accumulates per-hour tallies for one day-target allocation in thirty integer slots, hours 0
' through 29, so the window runs six hours past midnight into the next day. AddPlan adds one per
' call and AddTarget adds a given amount, and both write into the same slots. Each slot therefore
' ends up as the running sum of everything added for that hour. Neither method reads or changes
' Target; it is only carried alongside the tallies.
Namespace EventManagement.Demands
Public Class TargetDifference

  ''' <summary>
  ''' Neither AddPlan nor AddTarget touches this, so it stays Nothing until a caller assigns it.
  ''' </summary>
  Public Property Target As Plans.Commands.DayTargetAllocation
  ''' <summary>
  ''' Slot N holds the total for hour N counted from midnight of the base day, so slots 24 to 29 are
  ''' hours 0 to 5 of the following day. Every slot starts at zero.
  ''' </summary>
  Public Property DifferenceHour00 As Int32
  Public Property DifferenceHour01 As Int32
  Public Property DifferenceHour02 As Int32
  Public Property DifferenceHour03 As Int32
  Public Property DifferenceHour04 As Int32
  Public Property DifferenceHour05 As Int32
  Public Property DifferenceHour06 As Int32
  Public Property DifferenceHour07 As Int32
  Public Property DifferenceHour08 As Int32
  Public Property DifferenceHour09 As Int32
  Public Property DifferenceHour10 As Int32
  Public Property DifferenceHour11 As Int32
  Public Property DifferenceHour12 As Int32
  Public Property DifferenceHour13 As Int32
  Public Property DifferenceHour14 As Int32
  Public Property DifferenceHour15 As Int32
  Public Property DifferenceHour16 As Int32
  Public Property DifferenceHour17 As Int32
  Public Property DifferenceHour18 As Int32
  Public Property DifferenceHour19 As Int32
  Public Property DifferenceHour20 As Int32
  Public Property DifferenceHour21 As Int32
  Public Property DifferenceHour22 As Int32
  Public Property DifferenceHour23 As Int32
  Public Property DifferenceHour24 As Int32
  Public Property DifferenceHour25 As Int32
  Public Property DifferenceHour26 As Int32
  Public Property DifferenceHour27 As Int32
  Public Property DifferenceHour28 As Int32
  Public Property DifferenceHour29 As Int32

  ''' <summary>
  ''' Adds one to the slot for the given hour after moving it by dayDiff whole days.
  ''' </summary>
  Public Sub AddPlan(ByVal hour As Int32, ByVal dayDiff As Int32)
    ' Example: hour 3 with dayDiff 1 becomes 27 and goes to DifferenceHour27, while hour 23 with
    ' dayDiff -1 becomes -1.
    hour += dayDiff * 24
    ' A shifted hour outside 0 to 29 matches no case, so the call changes nothing and raises no
    ' error.
    Select Case hour
      Case 0 : DifferenceHour00 += 1
      Case 1 : DifferenceHour01 += 1
      Case 2 : DifferenceHour02 += 1
      Case 3 : DifferenceHour03 += 1
      Case 4 : DifferenceHour04 += 1
      Case 5 : DifferenceHour05 += 1
      Case 6 : DifferenceHour06 += 1
      Case 7 : DifferenceHour07 += 1
      Case 8 : DifferenceHour08 += 1
      Case 9 : DifferenceHour09 += 1
      Case 10 : DifferenceHour10 += 1
      Case 11 : DifferenceHour11 += 1
      Case 12 : DifferenceHour12 += 1
      Case 13 : DifferenceHour13 += 1
      Case 14 : DifferenceHour14 += 1
      Case 15 : DifferenceHour15 += 1
      Case 16 : DifferenceHour16 += 1
      Case 17 : DifferenceHour17 += 1
      Case 18 : DifferenceHour18 += 1
      Case 19 : DifferenceHour19 += 1
      Case 20 : DifferenceHour20 += 1
      Case 21 : DifferenceHour21 += 1
      Case 22 : DifferenceHour22 += 1
      Case 23 : DifferenceHour23 += 1
      Case 24 : DifferenceHour24 += 1
      Case 25 : DifferenceHour25 += 1
      Case 26 : DifferenceHour26 += 1
      Case 27 : DifferenceHour27 += 1
      Case 28 : DifferenceHour28 += 1
      Case 29 : DifferenceHour29 += 1
    End Select
  End Sub
  ''' <summary>
  ''' Uses the same day shift and the same silent skip of out-of-range hours as AddPlan, but adds
  ''' value instead of one, so a negative value lowers the slot. Example: hour 5, value 4 and
  ''' dayDiff 0 add 4 to DifferenceHour05.
  ''' </summary>
  Public Sub AddTarget(ByVal hour As Int32, ByVal value As Int32, ByVal dayDiff As Int32)
    hour += dayDiff * 24
    Select Case hour
      Case 0 : DifferenceHour00 += value
      Case 1 : DifferenceHour01 += value
      Case 2 : DifferenceHour02 += value
      Case 3 : DifferenceHour03 += value
      Case 4 : DifferenceHour04 += value
      Case 5 : DifferenceHour05 += value
      Case 6 : DifferenceHour06 += value
      Case 7 : DifferenceHour07 += value
      Case 8 : DifferenceHour08 += value
      Case 9 : DifferenceHour09 += value
      Case 10 : DifferenceHour10 += value
      Case 11 : DifferenceHour11 += value
      Case 12 : DifferenceHour12 += value
      Case 13 : DifferenceHour13 += value
      Case 14 : DifferenceHour14 += value
      Case 15 : DifferenceHour15 += value
      Case 16 : DifferenceHour16 += value
      Case 17 : DifferenceHour17 += value
      Case 18 : DifferenceHour18 += value
      Case 19 : DifferenceHour19 += value
      Case 20 : DifferenceHour20 += value
      Case 21 : DifferenceHour21 += value
      Case 22 : DifferenceHour22 += value
      Case 23 : DifferenceHour23 += value
      Case 24 : DifferenceHour24 += value
      Case 25 : DifferenceHour25 += value
      Case 26 : DifferenceHour26 += value
      Case 27 : DifferenceHour27 += value
      Case 28 : DifferenceHour28 += value
      Case 29 : DifferenceHour29 += value
    End Select
  End Sub

End Class
End Namespace
