''' <summary>The NAV data cycle in use and the dates it is valid between.</summary>
Public Class clsNAVDBInfo
    Public Property NAVCycle As String
    Public Property ValidFrom As Date
    Public Property ValidTo As Date
End Class
