Public Class clsAcftConfiguration

    ''' <summary>
    ''' Fixed 1000-byte record; every field is read at a fixed offset, so each Start plus Length
    ''' must stay within 1000.
    ''' </summary>
    Private _Data() As Byte = New Byte(999) {}
    Private _FlList As New Dictionary(Of Integer, Integer)
    Private _SpeedList As New Dictionary(Of Integer, Integer)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Data() As Byte)
        Me.New()
        Initialize(Data)
    End Sub

    Private Sub Initialize(ByVal Data() As Byte)
        Try
            ' Input longer than 1000 bytes makes Array.Copy throw; shorter input leaves the
            ' remaining bytes zero.
            Array.Copy(Data, 0, _Data, 0, Data.Length)
            ' Dictionary.Add throws on a repeated key, so the lists must be built only once per
            ' instance; only the constructor reaches here.
            MakeFlList()
            MakeSpeedList()
        Catch ex As Exception
            ' Rethrown as a plain Exception whose message is the original's full text.
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Generates fl list if this configuration
    ''' </summary>
    Private Sub MakeFlList()
        Dim arr(1) As Byte
        Try
            For i As Integer = 1 To 10
                ' Entry i is a 2-byte Int16 at offset 99 + (i - 1) * 30; i = 3 reads bytes 159 and
                ' 160. Keys run 1 to 10.
                Dim StartIndex As Integer = ((((i - 1) * 30) + 100) - 1)
                Array.Copy(_Data, StartIndex, arr, 0, arr.Length)
                Dim varFL As Integer = ByteArrayToshort(arr)
                FlList.Add(i, varFL)
                arr.Initialize()
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Generates speed list of this configuration
    ''' </summary>
    Private Sub MakeSpeedList()
        Dim arr(1) As Byte
        Try
            For i As Integer = 1 To 10
                ' Same layout with a 40-byte stride: offset 99 + (i - 1) * 40, so i = 10 reads
                ' bytes 459 and 460.
                Dim StartIndex As Integer = ((((i - 1) * 40) + 100) - 1)
                Array.Copy(_Data, StartIndex, arr, 0, arr.Length)
                Dim varFL As Integer = ByteArrayToshort(arr)
                SpeedList.Add(i, varFL)
                arr.Initialize()
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Gets a key/value set where key is fl index and value is fl
    ''' </summary>
    Public ReadOnly Property FlList() As Dictionary(Of Integer, Integer)
        Get
            Return _FlList
        End Get
    End Property

    ''' <summary>
    ''' Gets a key/value set where key is fl index and value is speed
    ''' </summary>
    Public ReadOnly Property SpeedList() As Dictionary(Of Integer, Integer)
        Get
            Return _SpeedList
        End Get
    End Property

    ''' <summary>
    ''' Data used for generating this object
    ''' </summary>
    Public ReadOnly Property Data() As Byte()
        Get
            Return _Data
        End Get
    End Property

    ''' <summary>
    ''' Gets max take off weight of this configuration
    ''' </summary>
    Public ReadOnly Property MTOW() As Integer
        Get
            ' Math.Round rounds halves to even, so 72500.5 becomes 72500; NaN or a mass outside
            ' Integer range makes CInt throw.
            Return CInt(Math.Round(GetMaxTakeoffMass(), 0))
        End Get
    End Property
#End Region

#Region "Methods"
    Private Function ByteArrayToSingle(ByVal Arr() As Byte) As Single
        Try
            ' BitConverter reads from index 0 in the machine's byte order and needs at least 4
            ' bytes here, 2 for ToInt16 below.
            Return BitConverter.ToSingle(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAcftConfiguration", ex)
        End Try
    End Function

    Private Function ByteArrayToInteger(ByVal Arr() As Byte) As Integer
        Try
            Return BitConverter.ToInt32(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAcftConfiguration", ex)
        End Try
    End Function

    Private Function ByteArrayToshort(ByVal Arr() As Byte) As Int16
        Try
            Return BitConverter.ToInt16(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAcftConfiguration", ex)
        End Try
    End Function

    ''' <summary>
    ''' Gets speed by a given fl index
    ''' </summary>
    ''' <param name="FlIndex">fl index</param>
    Public Function GetSpeed(ByVal FlIndex As Integer) As Integer
        Try
            ' Only keys 1 to 10 exist; any other index raises KeyNotFoundException, rethrown as a
            ' plain Exception.
            Return SpeedList(FlIndex)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Gets ident
    ''' </summary>
    ''' <returns>ident</returns>
    Public Function GetIdent() As String
        Dim start As Integer = 0
        Dim length As Integer = 7
        Try
            Return GetStringValueFromData(start, length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets maximun take off mass
    ''' </summary>
    ''' <returns>maximun take off mass</returns>
    Public Function GetMaxTakeoffMass() As Single
        Dim start As Integer = 4
        Dim length As Integer = 4
        Try
            ' Read as a 4-byte Single from bytes 4 to 7, not as text.
            Return GetSingleValueFromData(start, length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets name
    ''' </summary>
    ''' <returns>name</returns>
    Public Function GetName() As String
        Dim start As Integer = 99
        Dim length As Integer = 20
        Try
            Return GetStringValueFromData(start, length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets cost pr hour
    ''' </summary>
    ''' <returns>cost pr hou</returns>
    Public Function GetCostPrHour() As Single
        ' Also a binary 4-byte Single, bytes 132 to 135.
        Dim start As Integer = 132
        Dim length As Integer = 4
        Try
            Return GetSingleValueFromData(start, length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets route type
    ''' </summary>
    ''' <returns>route type</returns>
    Public Function GetRouteType() As String
        Dim start As Integer = 160
        Dim length As Integer = 1
        Try
            ' Returns an empty string when that byte is zero or whitespace.
            Return GetStringValueFromData(start, length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets EROPS distance
    ''' </summary>
    ''' <returns>EROPS distance</returns>
    Public Function GetEROPSDistance() As Integer
        Dim start As Integer = 187
        Dim length As Integer = 4
        Dim ret As Integer
        Try
            ' Read as four ASCII characters; the TryParse result is ignored, so blank or
            ' non-numeric text yields 0. Text "  90" gives 90.
            Integer.TryParse(GetStringValueFromData(start, length), ret)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Gets EROPS minutes
    ''' </summary>
    ''' <returns>EROPS minutes</returns>
    Public Function GetEROPSMinutes() As Integer
        Dim start As Integer = 191
        Dim length As Integer = 4
        Dim ret As Integer
        Try
            ' Same parsing as the distance: unparsable text gives 0.
            Integer.TryParse(GetStringValueFromData(start, length), ret)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Gets ETOPS distance0
    ''' </summary>
    ''' <returns>ETOPS distance0</returns>
    Public Function GetETOPSDistance0() As Integer
        Dim start As Integer = 398
        Dim length As Integer = 4
        Dim ret As Integer
        Try
            Integer.TryParse(GetStringValueFromData(start, length), ret)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Gets ETOPS minutes0
    ''' </summary>
    ''' <returns>ETOPS minutes0</returns>
    Public Function GetETOPSMinutes0() As String
        ' Minutes are returned unparsed. Each ETOPS pair takes 8 bytes: minutes at 394 + 8n and
        ' distance at 398 + 8n, for n = 0 to 2.
        Dim start As Integer = 394
        Dim length As Integer = 4
        Try
            Return GetStringValueFromData(start, length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets ETOPS distance1
    ''' </summary>
    ''' <returns>ETOPS distance1</returns>
    Public Function GetETOPSDistance1() As Integer
        Dim start As Integer = 406
        Dim length As Integer = 4
        Dim ret As Integer
        Try
            Integer.TryParse(GetStringValueFromData(start, length), ret)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Gets ETOPS minutes1
    ''' </summary>
    ''' <returns>ETOPS minutes1</returns>
    Public Function GetETOPSMinutes1() As String
        Dim start As Integer = 402
        Dim length As Integer = 4
        Try
            Return GetStringValueFromData(start, length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets ETOPS distance2
    ''' </summary>
    ''' <returns>ETOPS distance2</returns>
    Public Function GetETOPSDistance2() As Integer
        Dim start As Integer = 414
        Dim length As Integer = 4
        Dim ret As Integer
        Try
            Integer.TryParse(GetStringValueFromData(start, length), ret)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Gets ETOPS minutes2
    ''' </summary>
    ''' <returns>ETOPS minutes2</returns>
    Public Function GetETOPSMinutes2() As String
        Dim start As Integer = 410
        Dim length As Integer = 4
        Try
            Return GetStringValueFromData(start, length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets tail number
    ''' </summary>
    ''' <returns>tail number</returns>
    Public Function GetTailnumber() As String
        Dim start As Integer = 212
        Dim length As Integer = 10
        Try
            Return GetStringValueFromData(start, length)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets string from data. Removes all nulls and trims string
    ''' </summary>
    ''' <param name="Start">Start</param>
    ''' <param name="Length">Length</param>
    ''' <returns>string</returns>
    Private Function GetStringValueFromData(ByVal Start As Integer, ByVal Length As Integer) As String
        Dim ret As String = ""
        Dim Arr(Length - 1) As Byte
        Try
            Array.Copy(Data, Start, Arr, 0, Length)
            ' Bytes above 127 decode as "?". Nulls are removed anywhere in the field, not only at
            ' the end, before surrounding whitespace is trimmed.
            ret = System.Text.Encoding.ASCII.GetString(Arr).Replace(Chr(0), "").Trim
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Gets siongle value from data
    ''' </summary>
    ''' <param name="Start">Start</param>
    ''' <param name="Length">Length</param>
    ''' <returns>siongle</returns>
    Private Function GetSingleValueFromData(ByVal Start As Integer, ByVal Length As Integer) As Single
        Dim ret As String = ""
        Dim Arr(Length - 1) As Byte
        Try
            ' ToSingle uses only the first 4 bytes; fewer than 4 makes it throw.
            Array.Copy(Data, Start, Arr, 0, Length)
            ret = ByteArrayToSingle(Arr)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ret
    End Function

#End Region

End Class
