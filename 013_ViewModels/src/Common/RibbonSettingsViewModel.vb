Namespace Common
    ''' <summary>
    ''' The ribbon settings; AddBarItemHandlersDelegate is how a ribbon set, once applied, hands each
    ''' bar item back to have its handlers added.
    ''' </summary>
    Partial Public Class RibbonSettingsViewModel

        Public Delegate Sub AddBarItemHandlersDelegate(barItem As Object)

    End Class
End Namespace
