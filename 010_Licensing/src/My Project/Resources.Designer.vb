Namespace My.Resources
    ''' <summary>
    ''' The images of the licence states that the splash shows, from Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName>
    Friend Module Resources
        Private _resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If _resourceManager Is Nothing Then
                    _resourceManager = New Global.System.Resources.ResourceManager("Licensing.Resources", GetType(Resources).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property

        Friend ReadOnly Property Lizenz_Attention As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lizenz_Attention"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lizenz_Info As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lizenz_Info"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lizenz_KeineSeriennummer As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lizenz_KeineSeriennummer"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lizenz_NoActivation As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lizenz_NoActivation"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lizenz_Ok As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lizenz_Ok"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lizenz_Unknown As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lizenz_Unknown"), Bitmap)
            End Get
        End Property
    End Module
End Namespace
