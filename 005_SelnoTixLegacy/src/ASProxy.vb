Imports System.Net

''' <summary>
''' Represents a class that manages the use of a proxy within the SelnoTix system.
''' </summary>
Public Class ASProxy

    ''' ---------------------------------------------------------------------------------
    ''' <summary>
    '''     Gets a proxy based on what is specified in the PPS2CBSettings.ini file 
    '''     or the system config file.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------
    Public Shared Function GetProxy() As IWebProxy

        ' The comparisons are exact and case-sensitive. Only "YES" turns on the manually
        ' configured proxy.
        Select Case PPS2CBSettings.UseProxy

            Case "YES"
                Dim myProxy As WebProxy
                ' An empty or non-numeric port falls back to 80.
                If IsNumeric(PPS2CBSettings.ProxyPort) Then
                    myProxy = New WebProxy(PPS2CBSettings.ProxyAddress, _
                                           CInt(PPS2CBSettings.ProxyPort))
                Else
                    myProxy = New WebProxy(PPS2CBSettings.ProxyAddress, 80)
                End If

                ' Credentials are attached only when ProxyAuth is exactly "YES". Otherwise the
                ' proxy is used without credentials.
                If PPS2CBSettings.ProxyAuth = "YES" Then
                    Dim myCredentials As ICredentials = New NetworkCredential(PPS2CBSettings.ProxyUser, PPS2CBSettings.ProxyPassword)
                    myProxy.Credentials = myCredentials
                End If

                Return myProxy
            Case Else
                ' GetSystemWebProxy uses the user's Windows Internet settings. DefaultWebProxy
                ' follows the application configuration file.
                If PPS2CBSettings.UseSystemProxy = "YES" Then
                    Return WebRequest.GetSystemWebProxy()
                Else
                    Return WebRequest.DefaultWebProxy
                End If
        End Select

    End Function

End Class
