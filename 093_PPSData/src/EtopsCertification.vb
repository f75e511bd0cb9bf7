''' <summary>
''' Holds a distance and a minutes value, starting at zero and empty.
''' </summary>
Public Class EtopsCertification
    Public Distance As Integer = 0
    Public Minutes As String = ""

    Public Sub New()

    End Sub
End Class
