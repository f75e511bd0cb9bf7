''' <summary>
''' Declares an empty class with no members or behavior.
''' </summary>
Public Class clsSQLData

End Class
