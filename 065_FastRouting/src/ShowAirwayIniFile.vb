''' <summary>
''' Result type for files that contain a SHOWAIRWAY line.
''' </summary>
Public Class ShowAirwayIniFile
    Inherits IniFileBase

End Class
