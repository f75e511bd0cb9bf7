' Gives typed, read-only access to the images and texts embedded in the assembly. The module and
' the class each keep one ResourceManager, which is created the first time their ResourceManager
' property is read. Each property then asks that manager for one named entry and converts it to
' its declared type. Because of HideModuleName, callers can write My.Resources.connect without
' naming the module.
Namespace My.Resources

    ''' <summary>
    ''' The program's images (My/Resources.resx): the connection state, the application icon and the help icon.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        ''' <summary>
        ''' Stays Nothing until ResourceManager is first read, then holds that manager for every
        ''' later lookup.
        ''' </summary>
        Private s_ResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If s_ResourceManager Is Nothing Then
                    ' The base name must match the embedded resource name in this assembly, or
                    ' GetObject throws MissingManifestResourceException.
                    s_ResourceManager = New Global.System.Resources.ResourceManager("PPSControlPanelSettings.Resources", GetType(Resources).Assembly)
                End If
                Return s_ResourceManager
            End Get
        End Property

        Friend ReadOnly Property connect() As Icon
            Get
                ' GetObject returns Nothing for an unknown name, and CType passes that through; an
                ' entry of another type makes the cast throw.
                Return CType(ResourceManager.GetObject("connect"), Icon)
            End Get
        End Property

        Friend ReadOnly Property NoConnect() As Icon
            Get
                Return CType(ResourceManager.GetObject("NoConnect"), Icon)
            End Get
        End Property

        Friend ReadOnly Property SELNOTIX_512x512() As Icon
            Get
                Return CType(ResourceManager.GetObject("SELNOTIX_512x512"), Icon)
            End Get
        End Property

        Friend ReadOnly Property NewQuestion() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewQuestion"), Bitmap)
            End Get
        End Property
    End Module

    ''' <summary>
    ''' The program's texts (My/TextResources.resx).
    ''' </summary>
    Friend Class TextResources

        Private Shared s_ResourceManager As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If s_ResourceManager Is Nothing Then
                    s_ResourceManager = New Global.System.Resources.ResourceManager("PPSControlPanelSettings.TextResources", GetType(TextResources).Assembly)
                End If
                Return s_ResourceManager
            End Get
        End Property

        Friend Shared ReadOnly Property SaveEMAXSYSettings_PleaseVerifyEmailAddresses() As String
            Get
                ' GetString looks the text up for the current UI culture and falls back to the
                ' neutral resources when no localized text exists.
                Return ResourceManager.GetString("SaveEMAXSYSettings_PleaseVerifyEmailAddresses")
            End Get
        End Property

        Friend Shared ReadOnly Property IsValidEmail_PleaseVerifyEmailAddress() As String
            Get
                Return ResourceManager.GetString("IsValidEmail_PleaseVerifyEmailAddress")
            End Get
        End Property

        Friend Shared ReadOnly Property UseWindows1252Encoding() As String
            Get
                Return ResourceManager.GetString("UseWindows1252Encoding")
            End Get
        End Property
    End Class
End Namespace
