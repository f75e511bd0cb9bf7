' Computes the three screen points of a triangle centred on a map point and sized by a
' MapItemSize, with blue as the default colour.
Imports System.Drawing
Public Class clsTriangle

    Private _Points(2) As Point
    Private _Color As Color = Color.Blue
    Private _SizeInPixels As Integer

    Public ReadOnly Property Points() As Point()
        Get
            Return _Points
        End Get
    End Property

    Public ReadOnly Property Color() As Color
        Get
            Return _Color
        End Get
    End Property

    Public Sub New(ByVal Center As clsMapPoint, ByVal Size As MapItemSize)
        ' A size outside these three cases leaves the size at 0, so all three points fall on the
        ' centre.
        Select Case Size
            Case MapItemSize.Small
                _SizeInPixels = 4
            Case MapItemSize.Medium
                _SizeInPixels = 8
            Case MapItemSize.Large
                _SizeInPixels = 15
        End Select

        ' The apex sits half the size above the centre and the base corners half below. CInt
        ' rounds halves to even, so Large at (100,100) gives (100,92), (108,108) and (92,108).
        Points(0) = New Point(Center.x, CInt(Center.y - _SizeInPixels / 2))
        Points(1) = New Point(CInt(Center.x + _SizeInPixels / 2), CInt(Center.y + _SizeInPixels / 2))
        Points(2) = New Point(CInt(Center.x - _SizeInPixels / 2), CInt(Center.y + _SizeInPixels / 2))
    End Sub

    Public Sub New(ByVal Color As Color, ByVal Center As clsMapPoint, ByVal Size As MapItemSize)
        Me.New(Center, Size)
        _Color = Color
    End Sub
End Class
