''' <summary>
''' A class with no members, fields or behaviour of its own.
''' </summary>
Public Class CDataRecievedArgs

End Class
