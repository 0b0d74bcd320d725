Namespace Negotiations

End Namespace
