''' <summary>
''' Result type for files with neither SHOWAIRWAY nor SHOWROUTE lines.
''' </summary>
Public Class NormalIniFile
    Inherits IniFileBase

End Class
