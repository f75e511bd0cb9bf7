' Stores an integer x and y pair and formats it as text; clsMapPoint builds on it.
Imports SelnoTix.Legacy.ASGeometry

Public Class clsPoint
    Private _x As Integer
    Private _y As Integer

	Sub New()

	End Sub

    Public Sub New(ByVal x As Integer, ByVal y As Integer)
        Call Me.New()
        Me.x = x
        Me.y = y
    End Sub

    Public Property x As Integer
        Get
            Return _x
        End Get
        Set(ByVal value As Integer)
            _x = value
        End Set
    End Property

    Public Property y As Integer
        Get
            Return _y
        End Get
        Set(ByVal value As Integer)
            _y = value
        End Set
    End Property

    ''' <summary>
    ''' For example, x 120 and y 45 give "120, 45".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return x.ToString & ", " & y.ToString
    End Function

End Class
