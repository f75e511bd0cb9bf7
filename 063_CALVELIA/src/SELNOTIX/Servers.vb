' Lists the server roles as an enumeration nested in Servers.
Namespace SELNOTIX
Public Class Servers

    Public Enum Server
        SQL
        SELNOTIX
        WXSUPPORT
        CREWBRIEFING
        DATASERVER
        AFTN1
        AFTN2
        FTP1
        SMS1
        SMS2
        FIREWALL
    End Enum
End Class
End Namespace
