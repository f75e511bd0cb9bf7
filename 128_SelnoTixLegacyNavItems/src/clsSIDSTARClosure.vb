''' <summary>
''' A closure of a SID or STAR (or of one of its points) at an airport, as kept in the SID/STAR
''' availability file. Open is False while the closure is active. ValidFrom and ValidTo are date
''' texts; DOW the days of week it applies; Toa the aircraft type it is limited to.
''' </summary>
Public Class clsSIDSTARClosure
    Public Property PointTypeId As String
    Public Property PtId As String
    Public Property SIDSTARId As String
    Public Property AptId As String
    Public Property FromToAPT As String
    Public Property Rwy As String
    Public Property DOW As String
    Public Property Toa As String
    Public Property ValidFrom As String
    Public Property ValidTo As String
    Public Property Remarks As String
    Public Property Open As Boolean

    Public Sub New(ByVal PointTypeId As String, ByVal PtId As String, ByVal SIDSTARId As String, ByVal AptId As String, ByVal Active As Boolean)
        Me.PointTypeId = PointTypeId
        Me.PtId = PtId
        Me.SIDSTARId = SIDSTARId
        Me.AptId = AptId
        Me.FromToAPT = AptId
        Me.Open = Not Active
    End Sub
End Class
