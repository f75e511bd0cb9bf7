''' <summary>
''' The up to four bottom text lines of a flight log, shown in property editors through
''' BottomTextConverter.
''' </summary>
<TypeConverter(GetType(BottomTextConverter))>
Public Class clsBottomText
    Public Property Line1 As String
    Public Property Line2 As String
    Public Property Line3 As String
    Public Property Line4 As String
End Class
