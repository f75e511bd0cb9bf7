''' <summary>
''' Declares a class with no members, fields or methods.
''' </summary>
Public Class CatFactor

End Class
