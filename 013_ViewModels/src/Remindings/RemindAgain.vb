' Nine remind-again options, declared in order from M5 to W1, with implicit values 0 to 8.
Namespace Remindings
Public Enum RemindAgain
    M5
    M10
    M15
    H1
    H2
    H4
    D1
    D2
    W1
End Enum
End Namespace
