' Loads an aircraft file from the account's assets directory into numbered 1000-byte configuration
' blocks and exposes values read from them. Load must run before the getters: it fills
' Configurations, then sets Speed, Name, Ident and Tailnumber through GetCruiseSpeed, GetName,
' GetIdent and GetTailnumber. Block 1 supplies name, tail number, cost and the EROPS/ETOPS values.
' Block 2 holds the flight-plan text fields read at fixed byte positions, block 10 the level list
' and block 12 the speeds. Getters rethrow failures as a plain Exception carrying the inner
' exception's text.
Imports System.Text
Imports System
Imports System.IO
Imports SelnoTix

Public Class clsAcftData

    ''' <summary>
    ''' Keyed by block number from 1 upward in file order. Load fills it only while it is empty, so
    ''' a second Load on the same instance keeps the existing blocks.
    ''' </summary>
    Public Configurations As New Dictionary(Of Integer, clsAcftConfiguration)
    ''' <summary>
    ''' Backing field for CurrentUser; it stays Nothing until it is set or first read.
    ''' </summary>
    Private pCurrentUser As ASInterfaces.UserInterfaces.IUser
    Public ReadOnly Property MTOW As Integer
        Get
            ' Keys run 1 to n without gaps, so a count of at least three means key 3 exists. With
            ' fewer blocks the getter ends without a Return and yields the Integer default 0.
            If Configurations Is Nothing = False AndAlso Configurations.Count > 0 AndAlso Configurations.Count >= 3 Then
                Return Configurations(3).MTOW
            End If
        End Get
    End Property

    ''' <summary>
    ''' Filled during Load from GetCruiseSpeed for level 250.
    ''' </summary>
    Public Property Speed As Double
    Public Property Name As String = ""
    Public Property Ident As String = ""
    Public Property Tailnumber As String = ""


    Public Sub New()

    End Sub

    Public Sub New(User As ASInterfaces.UserInterfaces.IUser)
        CurrentUser = User
    End Sub

    ''' <summary>
    ''' When no user was given, the getter fetches one from PPS2CBSettings.GetCurrentUser and caches
    ''' it in pCurrentUser.
    ''' </summary>
    Public Property CurrentUser As ASInterfaces.UserInterfaces.IUser
        Get
            If pCurrentUser Is Nothing Then
                pCurrentUser = Legacy.PPS2CBSettings.GetCurrentUser()
            End If
            Return pCurrentUser
        End Get
        Set(value As ASInterfaces.UserInterfaces.IUser)
            pCurrentUser = value
        End Set
    End Property

    ''' <summary>
    ''' Joins the non-blank values of Ident, Tailnumber and Name, in that order, with " - ". For
    ''' example, Ident "A1", a blank Tailnumber and Name "B" give "A1 - B". All blank gives an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property UniqueId As String
        Get

            Dim mySb As New StringBuilder
            If Not String.IsNullOrWhiteSpace(Ident) Then
                mySB.Append(Ident)
            End If

            If Not String.IsNullOrWhiteSpace(Tailnumber) Then
                If mySb.Length = 0 Then
                    mySb.Append(Tailnumber)
                Else
                    mySb.Append(" - " & Tailnumber)
                End If
            End If

            If Not String.IsNullOrWhiteSpace(Name) Then
                If mySb.Length = 0 Then
                    mySb.Append(Name)
                Else
                    mySb.Append(" - " & Name)
                End If
            End If

            Return mySB.ToString()

        End Get
    End Property

    ''' <summary>
    ''' Reading CurrentUser here may trigger the settings lookup for a user.
    ''' </summary>
    Public Sub Load(ByVal AcftId As String)

        Load(CurrentUser, AcftId)

    End Sub

    ''' <summary>
    ''' User must not be Nothing, because its CurrentAccount selects the assets directory that holds
    ''' &lt;AcftID&gt;.ac6.
    ''' </summary>
    Public Sub Load(User As ASInterfaces.UserInterfaces.IUser, AcftID As String)

        Dim AircraftConfigLen As Integer = 1000
        Dim filename As String = ""
        Dim AcftByteArray(), AcftConfigurationData() As Byte
        Dim offset As Integer
        Try

            If Configurations.Count = 0 Then

                filename = IO.Path.Combine(Legacy.PPS2CBSettings.AssetsDir(User.CurrentAccount), AcftID & ".ac6")
                AcftByteArray = LoadByteArray(filename)
                ReDim AcftConfigurationData(AircraftConfigLen - 1)
                Dim AllConfigsLoaded As Boolean = False

                Dim count As Integer = 1

                While AllConfigsLoaded = False

                    ' The buffer from LoadByteArray is one byte longer than the file. If it is
                    ' under 1000 bytes, no block is loaded and the sub returns before Speed and
                    ' the names are set, leaving Configurations empty.
                    If AcftByteArray.Length < AircraftConfigLen Then
                        Exit Sub
                    End If

                    ' Math.Min copies only the bytes left for the last block. The rest of the
                    ' buffer holds zeros from the clear below.
                    Array.Copy(AcftByteArray, offset, AcftConfigurationData, 0, Math.Min(AircraftConfigLen, AcftByteArray.Length - offset))
                    Dim AcftConfiguration As New clsAcftConfiguration(AcftConfigurationData)
                    Configurations.Add(count, AcftConfiguration)

                    count += 1
                    offset += AircraftConfigLen
                    Array.Clear(AcftConfigurationData, 0, AircraftConfigLen)

                    ' The loop stops once offset is within five bytes of the buffer end. For
                    ' example, a 12000-byte file gives a 12001-byte buffer; blocks at offsets 0 to
                    ' 11000 become keys 1 to 12, and offset 12000 >= 11996 ends the loop.
                    If offset >= AcftByteArray.Length - 5 Then
                        AllConfigsLoaded = True
                    End If

                End While

                ' These calls come after all blocks are stored, because GetCruiseSpeed needs
                ' blocks 10 and 12 and GetIdent needs block 2.
                Speed = GetCruiseSpeed(250)
                Name = GetName()
                Ident = GetIdent()
                Tailnumber = GetTailnumber()

            End If


        Catch ex As Exception
            ' Rewrapping keeps only the inner exception's text, not its type.
            Throw New Exception(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the whole file with a single Read call. A null or empty name, or a missing file,
    ''' raises an exception that is rewrapped with the message "PPSData - clsDatFile".
    ''' </summary>
    Public Function LoadByteArray(filename As String) As Byte()

        Dim arrByteContent As Byte() = New Byte() {0}
        Try

            If String.IsNullOrEmpty(filename) Then
                Throw New Exception("The filename is missing")
            End If

            If File.Exists(filename) = False Then
                Throw New Exception("The file " & filename & " doesn't exist." & vbCrLf & "The file is required for the program to start.")
            End If

            'Use FileStream to get a copy of the datafile to a byte array
            Using fsBytes As FileStream = File.Open(filename, FileMode.Open, FileAccess.Read, FileShare.Read)

                ' In VB the array bound is the highest index, so the buffer is one byte longer
                ' than the file and its last byte stays zero. Load's block count depends on this
                ' length.
                arrByteContent = New Byte(fsBytes.Length) {}
                fsBytes.Read(arrbyteContent, 0, arrByteContent.Length)

            End Using

            Return arrByteContent
        Catch ex As Exception
            Throw New Exception("PPSData - clsDatFile", ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns the speed from block 12 for the key in block 10's level list that this search
    ''' picks. Zero levels before the first positive one are skipped. A level equal to
    ''' FlightLevel is passed over, and the first level above it is taken unless a level below
    ''' FlightLevel is strictly nearer, in which case that lower level is taken. A zero after positive
    ''' levels ends the list, and the key before it is used. If the list runs out, the last key
    ''' is used. Example: with {1:200, 2:250, 3:300}, both 250 and 350 give key 3.
    ''' </summary>
    Public Function GetCruiseSpeed(FlightLevel As Integer) As Integer
        Try

            Dim cSpd As Integer

            ' With no blocks loaded this throws rather than returning a speed.
            If Configurations.Count > 0 Then

                Dim FlList As Dictionary(Of Integer, Integer) = GetFlList()
                Dim Key As Integer
                Dim CurrFL As Integer
                Dim PrevFL As Integer
                Dim FlIndex As Integer

                ' Key is declared outside the loop, so its value after Exit For or after the last
                ' pass is used below.
                For Each Key In FlList.Keys

                    CurrFL = FlList(Key)

                    If CurrFL > 0 Then
                        If CurrFL > FlightLevel Then

                            ' With {1:200, 2:280, 3:300}, FlightLevel 210 picks key 1 because 10 <
                            ' 70. FlightLevel 250 leaves FlIndex at 0 because 50 is not below 30,
                            ' so key 2 is used.
                            If PrevFL > 0 AndAlso PrevFL < FlightLevel AndAlso Math.Abs(FlightLevel - PrevFL) < Math.Abs(FlightLevel - CurrFL) Then
                                FlIndex = Key - 1
                            End If

                            Exit For

                        Else
                            PrevFL = CurrFL
                        End If

                    ElseIf PrevFL > 0 Then
                        If Key > 1 Then
                            ' Steps back to the key of the last positive level before the zero.
                            Key -= 1
                        End If
                        Exit For
                    End If

                Next

                ' Covers a list that ran out or hit a zero, where CurrFL is not above FlightLevel,
                ' and the case where the nearer-lower test did not fire; in both cases Key is used
                ' as it stands.
                If CurrFL <= FlightLevel Or FlIndex = 0 Then
                    FlIndex = Key
                End If

                cSpd = GetSpeed(FlIndex)

            Else

                Throw New Exception("No configurations in this aircraft (" & Name & ")")

            End If


            Return cSpd

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' This and the EROPS/ETOPS getters below read block 1 and return 0, or an empty string for the
    ''' minutes, when block 1 is absent.
    ''' </summary>
    Public Function GetEROPSDistance() As Integer
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetEROPSDistance
            End If

            Return 0

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function
    Public Function GetEROPSMinutes() As Integer
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetEROPSMinutes
            End If

            Return 0

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function


    Public Function GetETOPSDistance0() As Integer
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetETOPSDistance0
            End If

            Return 0

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' The ETOPS minute values are passed on as strings, unlike the integer distances.
    ''' </summary>
    Public Function GetETOPSMinutes0() As String
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetETOPSMinutes0
            End If

            Return ""

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function
    Public Function GetETOPSDistance1() As Integer
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetETOPSDistance1
            End If

            Return 0

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function
    Public Function GetETOPSMinutes1() As String
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetETOPSMinutes1
            End If

            Return ""

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function

    Public Function GetETOPSDistance2() As Integer
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetETOPSDistance2
            End If

            Return 0

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function
    Public Function GetETOPSMinutes2() As String
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetETOPSMinutes2
            End If

            Return ""

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Fails with a wrapped KeyNotFoundException when fewer than ten blocks were loaded.
    ''' </summary>
    Public Function GetFlList() As Dictionary(Of Integer, Integer)
        Try
            Return Configurations(10).FlList

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Block 12 maps the chosen level-list key to a speed; a missing block fails the same way as
    ''' GetFlList.
    ''' </summary>
    Private Function GetSpeed(FlIndex As Integer) As Integer
        Try
            Return Configurations(12).GetSpeed(FlIndex)

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' The block-2 text getters share one pattern. Offset holds the field length, not its position,
    ''' and the index passed to Array.Copy is the position. NUL bytes are dropped and spaces
    ''' trimmed. This field is one byte at index 8.
    ''' </summary>
    Public Function GetTOF() As String
        Dim Val As String

        Dim Offset As Integer = 1
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 8, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function
    ''' <summary>
    ''' One byte at index 7, just before the byte read by GetTOF.
    ''' </summary>
    Public Function GetRules() As String
        Dim Val As String

        Dim Offset As Integer = 1
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 7, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function


    Public Function GetOtherInfo() As String

        ' Three 54-byte text lines start at 74, 128 and 182, and a separate 54-byte remark starts
        ' at 480.
        Dim OtherInfoStr(2) As String

        Dim Offset As Integer = 54

        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Dim RemarksStr As New StringBuilder
        Dim Remarks As String
        Dim i As Integer = 0

        Try

            ' 74 + n * 54 gives the start of line n; for example, n = 2 gives 182, ending at 235.
            i = 74 + 0 * Offset
            Array.Copy(Me.Configurations(2).Data, i, cData, 0, Offset)
            OtherInfoStr(0) = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim
            OtherInfoStr(0) = OtherInfoStr(0).Replace(vbNullChar, "").Trim

            Array.Clear(cData, 0, cData.Length)
            i = 74 + 1 * Offset
            Array.Copy(Me.Configurations(2).Data, i, cData, 0, Offset)
            OtherInfoStr(1) = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim
            OtherInfoStr(1) = OtherInfoStr(1).Replace(vbNullChar, "").Trim

            Array.Clear(cData, 0, cData.Length)
            i = 74 + 2 * Offset
            Array.Copy(Me.Configurations(2).Data, i, cData, 0, Offset)
            OtherInfoStr(2) = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim
            OtherInfoStr(2) = OtherInfoStr(2).Replace(vbNullChar, "").Trim

            Array.Clear(cData, 0, cData.Length)
            i = 480

            Array.Copy(Me.Configurations(2).Data, i, cData, 0, Offset)
            Remarks = System.Text.Encoding.ASCII.GetString(cData)
            Remarks = Remarks.Replace(vbNullChar, "").Trim

            ' Non-empty parts are joined with one space. The final Trim removes the leading space
            ' left when the first line is empty.
            If String.IsNullOrEmpty(OtherInfoStr(0)) = False Then
                RemarksStr.AppendFormat("{0}", OtherInfoStr(0))
            End If

            If String.IsNullOrEmpty(OtherInfoStr(1)) = False Then
                RemarksStr.AppendFormat(" {0}", OtherInfoStr(1))
            End If

            If String.IsNullOrEmpty(OtherInfoStr(2)) = False Then
                RemarksStr.AppendFormat(" {0}", OtherInfoStr(2))
            End If

            If String.IsNullOrEmpty(Remarks) = False Then
                RemarksStr.AppendFormat(" {0}", Remarks)
            End If

            Return RemarksStr.ToString.Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Four bytes from index 9 through 12.
    ''' </summary>
    Public Function GetACType() As String
        Dim Val As String


        Dim Offset As Integer = 4
        Dim cData() As Byte
        ReDim cData(Offset - 1)
        Try
            Array.Copy(Me.Configurations(2).Data, 9, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try

        Return Val
    End Function

    ''' <summary>
    ''' Prefers the 60-byte field at 420. If that is blank, it reads the 12-byte field at 14
    ''' instead.
    ''' </summary>
    Public Function GetEquip() As String
        Dim Val As String = ""
        Dim Offset As Integer = 60
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 420, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

            If String.IsNullOrEmpty(Val) Then
                Array.Clear(cData, 0, cData.Length)

                ' cData stays 60 bytes long. After the clear only its first 12 bytes are filled,
                ' and the remaining zeros are removed as NULs.
                Offset = 12
                Array.Copy(Me.Configurations(2).Data, 14, cData, 0, Offset)
                Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

            End If

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function

    ''' <summary>
    ''' One byte at index 13.
    ''' </summary>
    Public Function GetWTC() As String
        Dim Val As String

        Dim Offset As Integer = 1
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 13, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function

    ''' <summary>
    ''' Same fallback as GetEquip: 20 bytes at 400, otherwise the single byte at 26.
    ''' </summary>
    Public Function GetSSR() As String
        Dim Val As String = ""

        Dim Offset As Integer = 20
        Dim cData() As Byte
        ReDim cData(Offset - 1)


        Try

            Array.Copy(Me.Configurations(2).Data, 400, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

            If String.IsNullOrEmpty(Val) Then
                Array.Clear(cData, 0, cData.Length)

                Offset = 1
                Array.Copy(Me.Configurations(2).Data, 26, cData, 0, Offset)
                Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

            End If

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try

        Return Val
    End Function

    ''' <summary>
    ''' Three bytes from index 27.
    ''' </summary>
    Public Function GetRadio() As String
        Dim Val As String

        Dim Offset As Integer = 3
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 27, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function

    ''' <summary>
    ''' Four bytes from index 30.
    ''' </summary>
    Public Function GetSurv() As String
        Dim Val As String

        Dim Offset As Integer = 4
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 30, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function

    ''' <summary>
    ''' Four bytes from index 34.
    ''' </summary>
    Public Function GetJacket() As String
        Dim Val As String

        Dim Offset As Integer = 4
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 34, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function
    ''' <summary>
    ''' Two bytes from index 39.
    ''' </summary>
    Public Function GetDing() As String
        Dim Val As String

        Dim Offset As Integer = 2
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 39, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function
    ''' <summary>
    ''' Three bytes from index 41.
    ''' </summary>
    Public Function GetCap() As String
        Dim Val As String

        Dim Offset As Integer = 3
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 41, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function
    ''' <summary>
    ''' One byte at index 44.
    ''' </summary>
    Public Function GetCover() As String
        Dim Val As String

        Dim Offset As Integer = 1
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 44, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function

    ''' <summary>
    ''' Ten bytes from index 45.
    ''' </summary>
    Public Function GetDingColour() As String
        Dim Val As String

        Dim Offset As Integer = 10
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 45, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function
    ''' <summary>
    ''' Twenty bytes from index 55.
    ''' </summary>
    Public Function GetAcftColour() As String

        Dim Val As String

        Dim Offset As Integer = 20
        Dim cData() As Byte
        ReDim cData(Offset - 1)

        Try

            Array.Copy(Me.Configurations(2).Data, 55, cData, 0, Offset)
            Val = System.Text.Encoding.ASCII.GetString(cData).Replace(vbNullChar, "").Trim

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
        Return Val
    End Function
    ''' <summary>
    ''' Returns an empty string when block 1 is absent; Load copies the result into Name.
    ''' </summary>
    Public Function GetName() As String
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetName
            End If

            Return ""

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try


    End Function
    Public Function GetTailnumber() As String
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetTailnumber
            End If

            Return ""

        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try


    End Function
    ''' <summary>
    ''' Unlike the block-1 getters this has no presence check, so a missing block 2 raises a wrapped
    ''' exception.
    ''' </summary>
    Public Function GetIdent() As String
        Try
            Return Configurations(2).GetIdent
        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' -1 signals that block 1 is absent.
    ''' </summary>
    Public Function GetCostPrHour() As Single
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetCostPrHour
            End If

            Return -1
        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' The String return type turns the -1 fallback into the text "-1".
    ''' </summary>
    Public Function GetRouteType() As String
        Try

            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetRouteType
            End If

            Return -1
        Catch Ex As Exception
            Throw New Exception(Ex.ToString)
        End Try
    End Function

End Class
