''' <summary>A plain 3D vector (latitude, longitude, elevation differences in the legacy geometry).</summary>
Public Class Vector3
    ''' <summary>
    ''' This is one shared instance; X, Y and Z are read-only, so no caller can change it.
    ''' </summary>
    Public Shared ReadOnly Property xAxis As New Vector3(1, 0, 0)

    Public ReadOnly Property X As Double
    Public ReadOnly Property Y As Double
    Public ReadOnly Property Z As Double

    Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Me.X = X : Me.Y = Y : Me.Z = Z
    End Sub

    Public ReadOnly Property Magnitude As Double
        Get
            Return Math.Sqrt(X * X + Y * Y + Z * Z)
        End Get
    End Property

    Public Function DotProduct(ByVal other As Vector3) As Double
        Return X * other.X + Y * other.Y + Z * other.Z
    End Function

    Public Function CrossProduct(ByVal other As Vector3) As Vector3
        Return New Vector3(Y * other.Z - Z * other.Y, Z * other.X - X * other.Z, X * other.Y - Y * other.X)
    End Function

    ''' <summary>The angle to other in radians (0 to pi).</summary>
    Public Function Angle(ByVal other As Vector3) As Double
        ' The cosine is clamped to -1..1 because rounding can push the ratio just outside that
        ' range, where Acos gives NaN. For example, (1,0,0) and (0,1,0) have a dot product of 0,
        ' which gives pi/2. A zero-length vector still makes the ratio NaN.
        Return Math.Acos(Math.Max(-1.0, Math.Min(1.0, DotProduct(other) / (Magnitude * other.Magnitude))))
    End Function
End Class
