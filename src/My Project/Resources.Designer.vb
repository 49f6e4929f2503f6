Namespace My.Resources

    '''<summary>
    '''  Класс ресурсов со строгой типизацией для поиска локализованных строк и т.д.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("IFNSinstall.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property capicom() As Byte()
            Get
                Return CType(ResourceManager.GetObject("capicom"), Byte())
            End Get
        End Property

        Friend ReadOnly Property CREATEOP() As String
            Get
                Return ResourceManager.GetString("CREATEOP")
            End Get
        End Property

        Friend ReadOnly Property CryptoTun() As Byte()
            Get
                Return CType(ResourceManager.GetObject("CryptoTun"), Byte())
            End Get
        End Property

    End Module

End Namespace
