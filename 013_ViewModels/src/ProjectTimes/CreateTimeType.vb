' Three time-creation modes marked with EnumMember for data-contract serialization; their implicit
' values are 0, 1 and 2.
Imports System.Runtime.Serialization

Namespace ProjectTimes
Public Enum CreateTimeType
    <EnumMember()> NotAllow
    <EnumMember()> Stamp
    <EnumMember()> CreateManualTime
End Enum
End Namespace
