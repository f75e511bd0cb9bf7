' Loads one airport's record from the APTUPD table of the wx database, keyed by ICAO code, and
' exposes its fields through read-only properties. All values are read once, in the constructor.
' The properties only return those stored copies, so an instance does not reflect later changes to
' the table.
Namespace SELNOTIX
Public Class Airport

#Region " Class information "
    ' -------------------------------------------------------------------------------
    ' 
    ' Creation date : From build 2.1 dec 23, 2003
    ' 
    ' Description : Provider class for basic airport information
    ' 
    ' -------------------------------------------------------------------------------
#End Region

#Region " Enums "
    Public Enum WXTypes
        Metar
        Taf
        LongTaf
        Notam
    End Enum
#End Region

#Region " Member variables "
    Private ExtraTableRead As Boolean = False

    Private CIcao As String
    Private CIata As String
    Private CName As String
    Private CVar As Integer
    Private CElev As Integer
    Private CRunw As Integer
    Private CLat As Double
    Private CLon As Double
#End Region

#Region " Properties "

    Public ReadOnly Property Iata() As String
        Get
            Return CIata
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return CName
        End Get
    End Property

    Public ReadOnly Property Var() As Integer
        Get
            Return CVar
        End Get
    End Property

    Public ReadOnly Property Elev() As Integer
        Get
            Return CElev
        End Get
    End Property

    Public ReadOnly Property Lat() As Double
        Get
            Return CLat
        End Get
    End Property

    Public ReadOnly Property Lon() As Double
        Get
            Return CLon
        End Get
    End Property
#End Region

#Region " Public methods "
#End Region

#Region " Constructors "
    Public Sub New(ByVal Icao As String)
        CIcao = Icao
        Dim cn As System.Data.SqlClient.SqlConnection = DataBase.SqlConnection(DataBases.wx)
        Dim cmd As New System.Data.SqlClient.SqlCommand
        cmd.Connection = cn
        cmd.CommandText = "SELECT IATA, NAME, VAR, ELEV, RUNW, LAT, LON FROM APTUPD WHERE ICAO=@ICAO"
        ' A Nothing code is sent as an empty string so the parameter always carries a value.
        cmd.Parameters.AddWithValue("@ICAO", If(Icao, ""))
        Dim dr As System.Data.SqlClient.SqlDataReader = Nothing
        Try
            dr = cmd.ExecuteReader()
            ' Only the first matching row is used. When nothing matches, no error is raised: the
            ' strings stay Nothing and the numbers stay 0.
            If dr.Read() = True Then
                ' Ordinals follow the SELECT list, so reordering the query shifts every read
                ' below. The typed getters throw on a NULL column.
                CIata = dr.GetString(0)
                CName = dr.GetString(1)
                CVar = dr.GetInt32(2)
                CElev = dr.GetInt32(3)
                CRunw = dr.GetInt32(4)
                CLat = dr.GetDouble(5)
                CLon = dr.GetDouble(6)
            End If
        Finally
            ' dr is still Nothing if ExecuteReader threw, hence the check. The connection is
            ' closed on every path.
            If dr IsNot Nothing Then dr.Close()
            cn.Close()
        End Try
    End Sub

#End Region

End Class
End Namespace
