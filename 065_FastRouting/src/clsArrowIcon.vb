' A PictureBox with a transparent background, so the parent control shows around the image.
Option Strict On
Option Explicit On
Public Class clsArrowIcon
    Inherits PictureBox

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        BackColor = Color.Transparent
    End Sub
End Class
