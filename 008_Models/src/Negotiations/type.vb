Namespace Negotiations
End Namespace
