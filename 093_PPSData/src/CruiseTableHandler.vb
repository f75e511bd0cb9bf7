' Keeps shared, process-wide cruise table state: a change flag, a string list, and a current
' string.
Option Strict On

Public Class CruiseTableHandler
    Public Shared CruiseTableChanged As Boolean = False
    Public Shared CurrentCruiseTableList As New List(Of String)
    Public Shared CurrentCruiseTable As String = ""

End Class
