' Unit in which a time-account value is expressed: hours or days.
Namespace TimeAccounts
Public Enum AccountValueTypes
    Hours
    Days
End Enum
End Namespace
