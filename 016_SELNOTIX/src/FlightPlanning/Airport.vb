' Represents one airport whose database record is looked up by ICAO code; a three-letter code is
' first translated to ICAO through a stored procedure. The constructor reads the core record and,
' unless told not to, also loads the runway list and the country. Each of these opens its own
' SqlConnection from the same connection string. Weather texts (METAR, TAF, LTA) are not read at
' construction; the first read of any weather property triggers LoadWX, which caches the results.
' Airports keeps Airport objects in an ArrayList and hands out AirportEnumerator instances so
' callers can use For Each.
Imports System.Data.SqlClient
Namespace FlightPlanning
    Public Class Airport
        Private ExtraTableRead As Boolean = False
        Private c_ICAO As String
        Private c_IATA As String
        Private c_Name As String
        Private c_Var As Integer
        Private c_Elev As Integer
        Private c_Runw As Integer
        Private c_Lat As Double
        Private c_Lon As Double
        'WX
        Private c_boWXLoaded As Boolean = False
        Private c_sWXLoadTime As String = "[WX not loaded]"
        Private c_boNoWXReportsAvailable As Boolean = False
        Private c_boCountryLoaded As Boolean = False
        'WX DATA
        Private c_SA As String      'METAR
        Private c_FC As String      'TAF
        Private c_FT As String      'LTA
        'airport
        Private c_sRWYList As String
        Private c_Country As String

        Public Sub New(ByVal sICAOorIATA As String, Optional ByVal boDontLoadRwyList_param As Boolean = False, Optional ByVal boDontLoadCountry_param As Boolean = False)
            ' Only lengths 3 and 4 set c_ICAO. Any other length leaves it Nothing, so the queries
            ' below send an empty string as @ICAO. An unknown IATA code gives "" from IATA2ICAO,
            ' and UCase keeps it "".
            Select Case Len(sICAOorIATA)
                Case 3 'IATA
                    c_ICAO = UCase(IATA2ICAO(sICAOorIATA))
                Case 4
                    c_ICAO = UCase(sICAOorIATA)
            End Select
            'POPULATE AIRPORT INFO
            Using Conn As New SqlConnection(SelnoTix.Legacy.DataBase.SqlConnStr(SelnoTix.Legacy.DataBases.DrasaVia))
                Using Cmd As New SqlCommand
                    Cmd.CommandText = "SELECT IATA, NAME, VAR, ELEV, RUNW, LAT, LON FROM APTUPD WITH (NOLOCK) WHERE ICAO=@ICAO"
                    Cmd.Parameters.AddWithValue("@ICAO", If(ICAO, ""))
                    Cmd.Connection = Conn
                    Conn.Open()
                    Using Rdr As SqlDataReader = Cmd.ExecuteReader
                        With Rdr
                            If .Read Then
                                'IATA
                                If Not (IsDBNull(Rdr(0)) = True) And Not (IsNothing(Rdr(0)) = True) Then
                                    If .GetString(0) <> "" And (Not (IsNothing(.GetString(0)) = True)) Then
                                        c_IATA = .GetString(0)
                                    Else
                                        c_IATA = "[No IATA found]"
                                    End If
                                Else
                                    c_IATA = "[No IATA found]"
                                End If
                                'NAME
                                If .GetString(1) <> "" And (Not (IsNothing(.GetString(1)) = True)) Then
                                    c_Name = .GetString(1)
                                Else
                                    c_Name = "[No name found]"
                                End If
                                'VAR
                                c_Var = .GetInt32(2)
                                c_Elev = .GetInt32(3)
                                c_Runw = .GetInt32(4)
                                c_Lat = .GetDouble(5)
                                c_Lon = .GetDouble(6)
                            Else 'airport not found??
                                c_IATA = "[No IATA found]"
                                c_Name = "[No name found]"
                                c_sRWYList = "[No RWY found]"
                                boDontLoadRwyList_param = True
                            End If
                        End With
                        ' This runs while the first connection is still open, because LoadRWYList
                        ' opens its own second connection. If a row was found but the caller
                        ' skipped the runway load, RWYList stays Nothing.
                        If boDontLoadRwyList_param = False Then LoadRWYList()
                    End Using
                End Using
            End Using
            ' In a single-line If, both statements after Then are conditional, so when the country
            ' load is skipped the flag stays False. LoadCountry also sets the same flag itself.
            If boDontLoadCountry_param = False Then LoadCountry() : c_boCountryLoaded = True
        End Sub
        Public ReadOnly Property ICAO As String
            Get
                Return c_ICAO
            End Get
        End Property
        Public ReadOnly Property IATA As String
            Get
                Return c_IATA
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return c_Name
            End Get
        End Property
        Public ReadOnly Property Var As Integer
            Get
                Return c_Var
            End Get
        End Property
        Public ReadOnly Property Elev As Integer
            Get
                Return c_Elev
            End Get
        End Property
        Public ReadOnly Property Lat As Double
            Get
                Return c_Lat
            End Get
        End Property

        Public ReadOnly Property Lon As Double
            Get
                Return c_Lon
            End Get
        End Property
        ''' <summary>
        ''' This stays "[WX not loaded]" until a weather load finishes with none of the three
        ''' reports set to "ERROR".
        ''' </summary>
        Public ReadOnly Property WXLoadTime As String
            Get
                Return c_sWXLoadTime
            End Get
        End Property
        ''' <summary>
        ''' Setting the flag after LoadWX means a result that contains "ERROR" is also cached. Later
        ''' reads return it without querying again, even though LoadWX itself sets the flag only on
        ''' full success.
        ''' </summary>
        Public ReadOnly Property SA As String
            Get
                If c_boWXLoaded = False Then LoadWX()
                c_boWXLoaded = True
                Return c_SA
            End Get
        End Property
        ''' <summary>
        ''' The METAR text goes through DblVbSpaceToHtml first, and VbLnBreakToHtml is applied to
        ''' that result.
        ''' </summary>
        Public ReadOnly Property SAasHtml As String
            Get
                If c_boWXLoaded = False Then LoadWX()
                c_boWXLoaded = True
                Return TextFxs.VbLnBreakToHtml(TextFxs.DblVbSpaceToHtml(c_SA))
            End Get
        End Property
        Public ReadOnly Property FC As String
            Get
                If c_boWXLoaded = False Then LoadWX()
                c_boWXLoaded = True
                Return c_FC
            End Get
        End Property
        Public ReadOnly Property FCasHtml As String
            Get
                If c_boWXLoaded = False Then LoadWX()
                c_boWXLoaded = True
                Return TextFxs.VbLnBreakToHtml(TextFxs.DblVbSpaceToHtml(c_FC))
            End Get
        End Property
        Public ReadOnly Property FT As String
            Get
                If c_boWXLoaded = False Then LoadWX()
                c_boWXLoaded = True
                Return c_FT
            End Get
        End Property
        Public ReadOnly Property FTasHtml As String
            Get
                If c_boWXLoaded = False Then LoadWX()
                c_boWXLoaded = True
                Return TextFxs.VbLnBreakToHtml(TextFxs.DblVbSpaceToHtml(c_FT))
            End Get
        End Property
        ''' <summary>
        ''' This is True only when all three reports came back as empty strings. Failed reports hold
        ''' "ERROR", which keeps this False.
        ''' </summary>
        Public ReadOnly Property NoWXReportsAvailable As Boolean
            Get
                If c_boWXLoaded = False Then LoadWX()
                c_boWXLoaded = True
                Return c_boNoWXReportsAvailable
            End Get
        End Property
        Public ReadOnly Property Country As String
            Get
                Return c_Country
            End Get
        End Property

        Public ReadOnly Property RWYList As String
            Get
                Return c_sRWYList
            End Get
        End Property
        ''' <summary>
        ''' Each of the three reads has its own Try, so one failing table leaves its field as
        ''' "ERROR" without stopping the others. A missing row gives "" instead. Only the first row
        ''' of each query is used.
        ''' </summary>
        Private Sub LoadWX()
            If c_boWXLoaded = False Then
                Using Conn As New SqlConnection(SelnoTix.Legacy.DataBase.SqlConnStr(SelnoTix.Legacy.DataBases.DrasaVia))
                    'SA
                    Try
                        Using Cmd As New SqlCommand
                            Cmd.Connection = Conn
                            Cmd.CommandText = "SELECT TEXT FROM METAR WITH (NOLOCK) WHERE ICAO=@ICAO"
                            Cmd.Parameters.AddWithValue("@ICAO", If(c_ICAO, ""))
                            ' The connection is opened only in the METAR block, and the TAF and
                            ' LTA commands reuse it. If opening fails, those two also fail and are
                            ' set to "ERROR".
                            Conn.Open()
                            Using Rdr As SqlDataReader = Cmd.ExecuteReader
                                If Rdr.Read Then
                                    c_SA = Rdr.GetString(0)
                                Else 'No METAR found
                                    c_SA = "" 'empty to show no wx
                                End If
                            End Using
                        End Using
                    Catch ex As Exception
                        c_SA = "ERROR"
                    End Try
                    'FC
                    Try
                        Using Cmd As New SqlCommand
                            Cmd.Connection = Conn
                            Cmd.CommandText = "SELECT TEXT FROM TAF WITH (NOLOCK) WHERE ICAO=@ICAO"
                            Cmd.Parameters.AddWithValue("@ICAO", If(c_ICAO, ""))
                            Using Rdr As SqlDataReader = Cmd.ExecuteReader
                                If Rdr.Read Then
                                    c_FC = Rdr.GetString(0)
                                Else 'no TAF found
                                    c_FC = ""
                                End If
                            End Using
                        End Using
                    Catch ex As Exception
                        c_FC = "ERROR"
                    End Try
                    'FT
                    Try
                        Using Cmd As New SqlCommand
                            Cmd.Connection = Conn
                            Cmd.CommandText = "SELECT TEXT FROM LTA WITH (NOLOCK) WHERE ICAO=@ICAO"
                            Cmd.Parameters.AddWithValue("@ICAO", If(c_ICAO, ""))
                            Using Rdr As SqlDataReader = Cmd.ExecuteReader
                                If Rdr.Read Then
                                    c_FT = Rdr.GetString(0)
                                Else 'no LTA found
                                    c_FT = ""
                                End If
                            End Using
                        End Using
                    Catch ex As Exception
                        c_FT = "ERROR"
                    End Try
                End Using
                'check, if none of reports has failed, then JUST DO it:
                If c_SA <> "ERROR" And c_FC <> "ERROR" And c_FT <> "ERROR" Then
                    c_boWXLoaded = True
                    c_sWXLoadTime = Format(Now, "yyyy-MM-dd HH:mm:ss")
                End If
                'NO WX situation?? OK:
                If c_SA = "" And c_FC = "" And c_FT = "" Then
                    c_boNoWXReportsAvailable = True
                End If
            End If
        End Sub


        ''' <summary>
        ''' If no EXTRA row matches, c_Country stays Nothing, but the loaded flag is still set so
        ''' the lookup is not repeated.
        ''' </summary>
        Private Sub LoadCountry()
            If c_boCountryLoaded = False Then
                Using Conn As New SqlConnection(SelnoTix.Legacy.DataBase.SqlConnStr(SelnoTix.Legacy.DataBases.DrasaVia))
                    Using Cmd As New SqlClient.SqlCommand
                        Cmd.Connection = Conn
                        Cmd.CommandText = "SELECT COUNTRY FROM EXTRA WITH (NOLOCK) WHERE ICAO=@ICAO"
                        Cmd.Parameters.AddWithValue("@ICAO", If(c_ICAO, ""))
                        Conn.Open()
                        Using Rdr As SqlDataReader = Cmd.ExecuteReader
                            If Rdr.Read Then
                                c_Country = Rdr.GetString(0)
                            End If
                        End Using
                    End Using
                End Using
                c_boCountryLoaded = True
            End If
        End Sub

        ''' <summary>
        ''' Each runway row's first column is trimmed and followed by two spaces, and the trailing
        ''' spaces are cut at the end. Example: rows " 09L " and "27R" give "09L  27R  ", which
        ''' becomes "09L  27R". No rows gives "".
        ''' </summary>
        Private Sub LoadRWYList()
            Dim sSPName As String = "as_GetAptRWYs"
            Using Conn As New SqlConnection(SelnoTix.Legacy.DataBase.SqlConnStr(SelnoTix.Legacy.DataBases.DrasaVia))
                Using Cmd As New SqlClient.SqlCommand
                    Cmd.CommandText = sSPName
                    Cmd.Connection = Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    'pars
                    Cmd.Parameters.AddWithValue("@ICAO", c_ICAO)
                    Conn.Open()
                    Using Rdr As SqlDataReader = Cmd.ExecuteReader
                        Dim sResult As New Text.StringBuilder
                        While Rdr.Read
                            sResult.Append(Trim(Rdr.GetString(0)))
                            sResult.Append("  ")
                        End While
                        c_sRWYList = RTrim(sResult.ToString)
                    End Using
                End Using
            End Using
        End Sub
        ''' <summary>
        ''' Returns the first column of the first row from the stored procedure, or "" when it
        ''' returns no row. This function is Shared, so it can be called without an Airport
        ''' instance, as the constructor does before any field is set.
        ''' </summary>
        Public Shared Function IATA2ICAO(ByVal sIATA As String) As String
            Dim sSPName As String = "as_AptIATA2ICAO"
            Using Conn As New SqlConnection(SelnoTix.Legacy.DataBase.SqlConnStr(SelnoTix.Legacy.DataBases.DrasaVia))
                Using Cmd As New SqlClient.SqlCommand
                    Cmd.CommandText = sSPName
                    Cmd.Connection = Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    'pars
                    Cmd.Parameters.AddWithValue("@IATA", sIATA)
                    Conn.Open()
                    Using Rdr As SqlDataReader = Cmd.ExecuteReader
                        If Rdr.Read Then
                            Return Rdr.GetString(0)
                        Else
                            Return ""
                        End If
                    End Using
                End Using
            End Using
        End Function
    End Class
    Public Class AirportEnumerator
        Implements System.Collections.IEnumerator
        ''' <summary>
        ''' This holds the same ArrayList that Airports owns, so airports added after the enumerator
        ''' was created are visible to it.
        ''' </summary>
        Private m_airports As ArrayList
        ''' <summary>
        ''' The position starts at -1 so the first MoveNext lands on index 0, as IEnumerator
        ''' requires.
        ''' </summary>
        Private m_position As Integer = -1
        Public Sub New(ByVal Airports As ArrayList)
            m_airports = Airports
        End Sub
        ''' <summary>
        ''' Reading Current before the first MoveNext, or after MoveNext has returned False, indexes
        ''' outside the list and throws.
        ''' </summary>
        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return m_airports(m_position)
            End Get
        End Property
        ''' <summary>
        ''' The position is advanced before the bounds check. For a list of 2, calls give True,
        ''' True, then False, and the position keeps growing on further calls.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            m_position += 1
            If m_position >= m_airports.Count Then Return False Else Return True
        End Function
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_position = -1
        End Sub
    End Class
    Public Class Airports
        Implements System.Collections.IEnumerable
        Private aroAirports As New ArrayList
        Public Sub AddAirport(ByVal NewAirport As Airport)
            aroAirports.Add(NewAirport)
        End Sub
        ''' <summary>
        ''' Each call returns a new enumerator starting before the first item, so separate For Each
        ''' loops do not share position.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New AirportEnumerator(aroAirports)
        End Function
    End Class
End Namespace
