' Declares a kernel that returns a component system chosen by its type parameter.
Namespace DCS
Public Interface IDataComponentSystemKernel

    Function [Get](Of TComponentSystem)() As TComponentSystem

End Interface
End Namespace
