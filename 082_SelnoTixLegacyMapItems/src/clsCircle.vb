' Both constructors end in SetCircle, which sets all three fields once; the read-only properties
' only hand them out, so a new centre or size needs a new instance.
Imports System.Drawing
''' <summary>
''' A circle around a map point, given by the top-left corner and the width of its bounding square
''' (the form Graphics.DrawEllipse takes).
''' </summary>
Public Class clsCircle

    Private _Center As Point
    Private _SizeInPixels As Integer
    Private _TopLeft As Point

    Public ReadOnly Property Center() As Point
        Get
            Return _Center
        End Get
    End Property

    Public ReadOnly Property SizeInPixels() As Integer
        Get
            Return _SizeInPixels
        End Get
    End Property

    Public ReadOnly Property TopLeft() As Point
        Get
            Return _TopLeft
        End Get
    End Property

    Public Sub New(ByVal Center As clsMapPoint, ByVal Size As MapItemSize)
        ' There is no Case Else, so a size other than the three named ones never calls SetCircle
        ' and leaves Center and TopLeft at (0, 0) and SizeInPixels at 0.
        Select Case Size
            Case MapItemSize.Small
                SetCircle(Center, 4)
            Case MapItemSize.Medium
                SetCircle(Center, 8)
            Case MapItemSize.Large
                SetCircle(Center, 15)
        End Select
    End Sub

    Public Sub New(ByVal Center As clsMapPoint, ByVal SizeInPixels As Integer)
        SetCircle(Center, SizeInPixels)
    End Sub

    Private Sub SetCircle(ByVal Center As clsMapPoint, ByVal SizeInPixels As Integer)
        _Center = New Point(CInt(Center.x), CInt(Center.y))
        _SizeInPixels = SizeInPixels
        ' TopLeft is worked from the unrounded centre, not from _Center: centre (100.6, 50.2) with
        ' size 15 gives Center (101, 50) but TopLeft (CInt(93.1), CInt(42.7)) = (93, 43). CInt
        ' rounds halves to even.
        _TopLeft = New Point(CInt(Center.x - SizeInPixels / 2), CInt(Center.y - SizeInPixels / 2))
    End Sub
End Class
