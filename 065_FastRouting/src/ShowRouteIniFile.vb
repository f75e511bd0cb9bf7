''' <summary>
''' Result type for files that contain a SHOWROUTE line.
''' </summary>
Public Class ShowRouteIniFile
    Inherits IniFileBase

End Class
