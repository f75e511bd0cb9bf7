Imports System.Drawing

''' <summary>
''' Computes the factor that scales a bitmap to a target physical height or width in centimetres,
''' using the image's own resolution. The source Bitmap is held open until Dispose.
''' </summary>
Public Class GraphicsDimensioner : Implements IDisposable
    Private _sSourceFilePath As String = ""
    Private _sResultFilePath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\GraphicsResizeResult.bmp"

#Region "Public properties"

    Public Property SourceFilePath As String
        Get
            Return _sSourceFilePath
        End Get
        Set(ByVal value As String)
            _sSourceFilePath = value
            ' Setting the path opens the file at once, so a missing or unreadable image throws
            ' here. Pixel size and DPI are cached so that the scale calculation needs no further
            ' file access.
            Dim bmpNew As New Bitmap(_sSourceFilePath)
            c_bmpS?.Dispose()
            c_bmpS = bmpNew
            c_sgS_hPx = c_bmpS.Height
            c_sgS_HorRes = c_bmpS.HorizontalResolution
            c_sgS_wPx = c_bmpS.Width
            c_sgS_VerRes = c_bmpS.VerticalResolution
        End Set
    End Property

    Public Property ResultFilePath As String
        Get
            Return _sResultFilePath
        End Get
        Set(ByVal value As String)
            _sResultFilePath = value
        End Set
    End Property
#End Region

#Region "Private properties"
    ' Source characteristics
    Private c_bmpS As Bitmap = Nothing
    Private c_sgS_hPx As Single = 0    ' Height
    Private c_sgS_HorRes As Single = 0
    Private c_sgS_wPx As Single = 0    ' Width
    Private c_sgS_VerRes As Single = 0

#End Region

    Public Function GetScaleForTargetDimensions(ByVal sgT_hCm As Single, Optional sgT_wCm As Single = 0) As Double
        ' Scaling is performed with the purpose of satisfying the user specified parameters of the target
        ' image dimensions. ONLY one dimension can be specified (either the target height, or the target
        ' width), since specifying both will cause distotion in most cases and is a less desirable approach in
        ' general. Hence, the function will return the value of type Double that represents the percent
        ' factor by which the original image dimension has to be scaled in order to get the target image
        ' dimensions. As a default, the function will assume target image height specification (the
        ' parameter sgT_wCm can be specified to override that assumption). The way the function can
        ' recognize which final dimension is specified in the call, is by setting the parameter that is NOT
        ' specified to zero (0). So, if the function is called with sgT_wCm parameter set to zero (or not set
        ' at all), it is assumed that target image height has been given and thus the target image width should
        ' be calculated, so that the proportion in the original image is preserved in the final image. And vice
        ' versa, hence you cannot specify 0 (zero) as the target dimension, or you will get no change between
        ' the original and resulting image!
        '
        ' The implementaton of the function is based on the simple property of the proportion:
        '
        ' Sa / Sb = Da / Db,
        '
        ' where Sa is original dimension, Sb is target dimension, Da is the scale factor and Db is the unit (=1)

        Dim d As Double = 1 ' Scale factor that delivers the desired result

        ' Convert pixel dimension to cm
        Dim sgS_hCm As Double = c_sgS_hPx / c_sgS_VerRes * 2.54
        ' Pixels divided by dots per inch gives inches, times 2.54 gives cm. For example, 600 px
        ' at 300 dpi is 2 in, which is 5.08 cm. Before SourceFilePath is set all four values are
        ' zero, so 0 / 0 makes these NaN and the result NaN.
        Dim sgS_wCm As Double = c_sgS_wPx / c_sgS_HorRes * 2.54

        ' Calculate scale factor for each direction
        Dim dScaleH As Double = sgT_hCm / sgS_hCm
        ' Both factors are computed, but only one is returned.
        Dim dScaleW As Double = sgT_wCm / sgS_wCm

        ' The result is a plain ratio where 1 means unchanged. For example, a target height of
        ' 10.16 cm over a source height of 5.08 cm gives 2.0. A zero height with no width returns
        ' 0.
        If sgT_wCm = 0 Then
            ' Height scaling assumed - calculate scale factor based on the target specified height
            d = dScaleH
        Else
            ' Width scaling assumed - calculate scale factor based on the target specified width
            d = dScaleW
        End If

        Return d
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The bitmap exists only once SourceFilePath has been set, hence the null check.
        c_bmpS?.Dispose()
    End Sub

End Class
