Namespace My.Resources

    '''<summary>
    '''  Класс ресурсов со строгой типизацией для поиска локализованных строк и т.д.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("IFNSinstall.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property capicom() As Byte()
            Get
                Return CType(ResourceManager.GetObject("capicom", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property CREATEOP() As String
            Get
                Return ResourceManager.GetString("CREATEOP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CryptoTun() As Byte()
            Get
                Return CType(ResourceManager.GetObject("CryptoTun", resourceCulture), Byte())
            End Get
        End Property

    End Module

End Namespace
