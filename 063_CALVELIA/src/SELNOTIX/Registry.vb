Imports Microsoft.Win32
Namespace SELNOTIX
Public Class Registry


    '*
    '* Get registry values
    '*


    Public Shared Function RegValueProxyEnable() As String


        ' OpenSubKey returns Nothing for a missing key, so any absent level makes the lookup throw
        ' a NullReferenceException.
        Using Reg As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings")
            ' A missing value falls back to 0, which comes back as the string "0".
            Return Reg.GetValue("ProxyEnable", 0)
        End Using

    End Function

    Public Shared Function RegValueProxyServer() As String


        Using Reg As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings")
            Return Reg.GetValue("ProxyServer", 0)
        End Using

    End Function

End Class
End Namespace
