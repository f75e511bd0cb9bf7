' Exposes the test window's two connection icons by reading them from the assembly's embedded
' resources through one shared ResourceManager that is created on first use.
Namespace My.Resources

    ''' <summary>The images of the test window (My/Resources.resx): the network connection state.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private s_ResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The manager is built on the first read of either icon and reused for every later
                ' read.
                If s_ResourceManager Is Nothing Then
                    s_ResourceManager = New Global.System.Resources.ResourceManager("RouteTester.Resources", GetType(Resources).Assembly)
                End If
                Return s_ResourceManager
            End Get
        End Property

        Friend ReadOnly Property connect() As Icon
            Get
                ' GetObject looks the name up for the current UI culture, and CType needs the
                ' stored object to be an Icon.
                Return CType(ResourceManager.GetObject("connect"), Icon)
            End Get
        End Property

        Friend ReadOnly Property NoConnect() As Icon
            Get
                Return CType(ResourceManager.GetObject("NoConnect"), Icon)
            End Get
        End Property
    End Module
End Namespace
