' Reads an aircraft's binary .ac6 file from the assets directory into numbered 1000-byte
' configuration records, then answers queries by reading fixed byte offsets from particular
' records. Record 1 feeds the general fields and the weight unit, record 2 the flight-plan fields,
' and record 3 the fuel and ramp mass. Records 4 to 9 hold named configurations, record 10 the
' flight-level list, and records 12 to 17 the cruise versions, with record 12 also giving speeds.
' Load must fill the shared Configurations dictionary first. Most getters catch any failure,
' including a missing record key, and rethrow it as a plain Exception whose message holds the
' original's full text.
Imports System.Text

Public Class clsAcftData

    Private pAcft As String
    ''' <summary>
    ''' Keys are 1-based record numbers that Load assigns in file order, so record n starts at byte
    ''' (n-1)*1000 of the file.
    ''' </summary>
    Private pConfigurations As New Dictionary(Of Integer, clsAcftConfiguration)
    Public Enum AcftWeithtUnit
        KG = 0
        Lbs = 1
    End Enum

    Public Property Configurations() As Dictionary(Of Integer, clsAcftConfiguration)
        Get
            Return pConfigurations
        End Get
        Set(ByVal value As Dictionary(Of Integer, clsAcftConfiguration))
            pConfigurations = value
        End Set
    End Property

    Public ReadOnly Property Acft() As String
        Get
            Return pAcft
        End Get
    End Property

    ''' <summary>
    ''' Reads record 2 on every access, so it throws until Load has added that record.
    ''' </summary>
    Public ReadOnly Property AcftType() As String
        Get
            Return GetACType()
        End Get
    End Property
    Public Sub Load(AcftId As String, ACFT As String, AssetsDir As String)
        Try
            Dim DatFileName As String
            pAcft = ACFT
            ' Records load only into an empty dictionary, so a second call adds nothing, even for
            ' a different aircraft, yet pAcft is still overwritten.
            If Configurations.Count = 0 Then
                DatFileName = IO.Path.Combine(AssetsDir, pAcft & ".ac6")
                If IO.File.Exists(DatFileName) Then
                    Dim ByteArray As Byte() = LoadByteArray(DatFileName)
                    Dim DataBuffer(999) As Byte
                    Dim Index As Integer = 0
                    Dim EOF As Boolean = False
                    Dim BufferSize As Integer = 1000
                    Dim ConfigD As clsAcftConfiguration
                    Dim i As Integer = 1

                    Do Until EOF
                        ' A file shorter than one record yields no configurations. The test is
                        ' against the whole array, so once the first record fits it never ends the
                        ' loop.
                        If ByteArray.Length < BufferSize Then
                            Exit Sub
                        End If
                        ' Math.Min copies only what remains for a short final record. Because the
                        ' buffer is cleared after each record, the rest of that record reads as
                        ' zeros.
                        Array.Copy(ByteArray, Index, DataBuffer, 0, Math.Min(BufferSize, ByteArray.Length - Index))

                        ConfigD = New clsAcftConfiguration(DataBuffer)
                        Configurations.Add(i, ConfigD)
                        i = i + 1
                        Index = Index + BufferSize
                        Array.Clear(DataBuffer, 0, BufferSize)
                        ' Stops once fewer than six bytes lie past the next record's start. For a
                        ' 3003-byte file the array holds 3004 bytes, so after three records Index
                        ' is 3000, which is at least 2999, and exactly three records load.
                        If Index >= ByteArray.Length - 5 Then
                            EOF = True
                        End If
                    Loop

                End If
            End If
        Catch ex As Exception
            ' The new Exception keeps only the text of the original, so callers lose its type and
            ' inner exception.
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Function LoadByteArray(ByVal Filename As String) As Byte()
        ' Only returned if no exception occurs; both paths that skip reading end in a throw.
        Dim ByteArr As Byte() = {0}
        Dim DotNetFile As IO.FileStream

        Try
            If IO.File.Exists(Filename) Then
                DotNetFile = IO.File.Open(Filename, IO.FileMode.Open, IO.FileAccess.Read)
                ' ReDim takes an upper bound, so the array is one byte longer than the file and
                ' that last byte stays zero.
                ReDim ByteArr(CInt(DotNetFile.Length))
                DotNetFile.Read(ByteArr, 0, ByteArr.Length)
                DotNetFile.Close()
            Else

                Throw New System.Exception("The file " & Filename & " doesn't exist.")
            End If
            Return ByteArr
        Catch Ex As Exception
            ' Wraps every failure, including the missing-file exception above, as the inner
            ' exception of a fixed message.
            Throw New Exception("PPSData - clsDatFile", Ex)
        End Try
    End Function

    ''' <summary>
    ''' Accepts only 4 to 9 and decodes the 20 ASCII bytes at offset 36 of that record. NULs are
    ''' removed first, then DOSTrim drops everything but letters, digits and whitespace.
    ''' </summary>
    Public Function GetConfigNameByNumber(ByVal Number As Short) As String
        If Number < 4 Then
            Throw New Exception("Acft config " & Number.ToString & " is invalid. Must be over 4")
        ElseIf Number > 9 Then
            Throw New Exception("Acft config " & Number.ToString & " is invalid. Must be less than 9")
        Else
            Dim bte(19) As Byte
            Array.Copy(Configurations(Number).Data, 36, bte, 0, 20)

            Return DOSTrim(System.Text.Encoding.ASCII.GetString(bte).Replace(vbNullChar, ""))
        End If
    End Function

    ''' <summary>
    ''' Keeps only letters, digits and whitespace, then trims the ends. For example, " A320-200 "
    ''' becomes "A320200".
    ''' </summary>
    Public Function DOSTrim(ByVal input As String) As String
        Dim sBuilder As New StringBuilder("")
        For i As Short = 0 To input.Length - 1
            If Char.IsLetterOrDigit(input(i)) Or Char.IsWhiteSpace(input(i)) Then sBuilder.Append(input(i))
        Next
        Return sBuilder.ToString.Trim
    End Function

    ''' <summary>
    ''' Returns the first of records 4 to 9 whose cleaned name equals ConfigName exactly. When none
    ''' matches, the function falls off its end and returns 0. A missing record among 4 to 9 throws
    ''' before any later one is checked.
    ''' </summary>
    Public Function GetConfigNumberByName(ByVal ConfigName As String) As Short
        For i As Short = 4 To 9
            If GetConfigNameByNumber(i) = ConfigName Then
                Return i
            End If
        Next i
    End Function

    ''' <summary>
    ''' Accepts only 12 to 17 and decodes the 18 ASCII bytes at offset 12 of that record, cleaned
    ''' the same way as configuration names.
    ''' </summary>
    Public Function GetCruiseVersionByNumber(ByVal Number As Short) As String
        If Number < 12 Then
            Throw New Exception("Acft config " & Number.ToString & " is invalid. Must be over 4")
        ElseIf Number > 17 Then
            Throw New Exception("Acft config " & Number.ToString & " is invalid. Must be less than 9")
        Else
            Dim bte(17) As Byte
            Array.Copy(Configurations(Number).Data, 12, bte, 0, 18)
            Return DOSTrim(System.Text.Encoding.ASCII.GetString(bte).Replace(vbNullChar, ""))
        End If
    End Function

    ''' <summary>
    ''' Scans records 12 to 17 in order. With no exact match it returns 0.
    ''' </summary>
    Public Function GetCruiseVersionByName(ByVal CruiseName As String) As Short
        For i As Short = 12 To 17
            If GetCruiseVersionByNumber(i) = CruiseName Then
                Return i
            End If
        Next i
    End Function

    Public Function GetAcftWeithtUnit() As AcftWeithtUnit
        ' BitConverter.ToChar reads bytes 131 and 132 of record 1 as one UTF-16 character. 'K' or
        ' 'k' with a zero second byte selects KG, and anything else selects Lbs.
        If UCase(BitConverter.ToChar(Configurations(1).Data, 131)) = "K" Then
            Return AcftWeithtUnit.KG
        Else
            Return AcftWeithtUnit.Lbs
        End If
    End Function

    Public Function GetMaxPax(ByVal ConfigName As String) As Short
        Dim TotalPax As Short = 0
        For i As Short = 1 To 10
            Dim nInt(1) As Byte
            ' Adds ten Int16 counts spaced 44 bytes apart from offset 107: 107, 151, and so on up
            ' to 503. The name is resolved again on each pass, and an unknown name resolves to key
            ' 0, which is absent, so the lookup throws.
            Array.Copy(Configurations(GetConfigNumberByName(ConfigName)).Data, 107 + (i * 44) - 44, nInt, 0, 2)
            TotalPax = TotalPax + BitConverter.ToInt16(nInt, 0)
        Next i
        Return TotalPax
    End Function

    Public Function GetMaxCargo(ByVal ConfigName As String) As Double
        Dim TotalCargo As Double = 0
        Dim Cargo As Double = 0
        Dim nSng(3) As Byte
        For i As Short = 1 To 10
            ' Reads ten Singles 44 bytes apart from offset 119, which puts the last at 515.
            Array.Copy(Configurations(GetConfigNumberByName(ConfigName)).Data, 119 + (i * 44) - 44, nSng, 0, 4)
            Cargo = BitConverter.ToSingle(nSng, 0)
            TotalCargo = TotalCargo + BitConverter.ToSingle(nSng, 0)
        Next i
        If GetAcftWeithtUnit() = AcftWeithtUnit.KG Then
            ' Divides by the pounds-per-kilogram factor when the unit is KG. A sum of 2204.62
            ' becomes about 1000.
            TotalCargo = TotalCargo / 2.20462262184878#
        End If
        Return TotalCargo
    End Function

    Public Function GetMaxFuel() As Integer
        Dim TotalFuel As Double
        For i As Short = 1 To 10
            Dim nSng(3) As Byte
            ' Fuel always comes from record 3: ten Singles 30 bytes apart, at offsets 109, 139 and
            ' so on up to 379.
            Array.Copy(Configurations(3).Data, 109 + (i * 30) - 30, nSng, 0, 4)
            Dim Fuel As Double = BitConverter.ToSingle(nSng, 0)
            TotalFuel = TotalFuel + BitConverter.ToSingle(nSng, 0)
        Next i
        If GetAcftWeithtUnit() = AcftWeithtUnit.KG Then
            TotalFuel = TotalFuel / 2.20462262184878#
        End If
        ' CInt rounds to the nearest integer, and exact halves go to the even neighbour.
        Return CInt(TotalFuel)
    End Function

    ''' <summary>
    ''' Walks the levels in the dictionary's enumeration order. It stops at the first key whose
    ''' level is above FlightLevel, and takes the key before it when that lower level is strictly
    ''' nearer, or one key before the first non-positive level that follows a positive one.
    ''' Otherwise it ends on the last key. With levels {1:100, 2:200, 3:300} and FlightLevel 250,
    ''' the speed index is 3, with 220 it is 2. With {1:100, 2:200, 3:0} it is 2. An empty list
    ''' gives index 0.
    ''' </summary>
    Public Function GetCruiseSpeed(ByVal FlightLevel As Integer) As Integer
        Try
            If Configurations.Count > 0 Then
                Dim FLList As Dictionary(Of Integer, Integer) = GetFlList()
                Dim F1 As Integer
                Dim FL1 As Integer
                Dim FL2 As Integer
                ' Stays 0 unless the lower neighbour wins. A 0 here later means "use F1".
                Dim FL1Index As Integer
                For Each kvp As Integer In FLList.Keys
                    F1 = kvp
                    FL1 = FLList(F1)
                    If FL1 > 0 Then
                        If FL1 > FlightLevel Then
                            ' FL2 starts at 0, so when the very first level is already above
                            ' FlightLevel its own key is used. With {1:100, 2:200} and FlightLevel
                            ' 50 the index is 1.
                            If FL2 > 0 AndAlso FL2 < FlightLevel AndAlso Math.Abs(FlightLevel - FL2) < Math.Abs(FlightLevel - FL1) Then
                                ' F1 - 1 is the previous key only when the keys are consecutive
                                ' integers.
                                FL1Index = F1 - 1
                            End If
                            Exit For
                        Else
                            FL2 = FL1
                        End If
                    ElseIf FL2 > 0 Then
                        If F1 > 1 Then
                            F1 = F1 - 1
                        End If
                        Exit For
                    End If
                Next
                ' This also covers a loop that runs out with every level at or below FlightLevel,
                ' where F1 is the last key visited.
                If FL1 <= FlightLevel Or FL1Index = 0 Then FL1Index = F1
                Return GetSpeed(FL1Index)
            Else
                ' An empty dictionary ends here and reaches the caller double-wrapped through the
                ' catch below.
                Throw New Exception("No configurations in this aircraft (" & Acft & ")")
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns record 10's list, which GetCruiseSpeed reads in key order.
    ''' </summary>
    Public Function GetFlList() As Dictionary(Of Integer, Integer)
        Try
            Return Configurations(10).FlList
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Speeds always come from record 12, indexed by the flight-level key that GetCruiseSpeed
    ''' chose.
    ''' </summary>
    Private Function GetSpeed(ByVal FlIndex As Integer) As Integer
        Try
            Return Configurations(12).GetSpeed(FlIndex)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
    Public Function GetEngineTypes() As String
        Try
            ' Record-1 getters fall back instead of throwing when record 1 is absent. Text fields
            ' give "", the EROPS values -1, and runway length 0.
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetEngineTypes
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetPPSName() As String
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetPPSName()
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetName() As String
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetName()
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetTailnumber() As String
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetTailnumber()
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetEROPSDistNM() As Integer
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetEROPSDistNM()
            Else
                Return -1
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetEROPSMins() As Integer
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetEROPSMins()
            Else
                Return -1
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetMinAltRwyLength() As Integer
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetMinAltRwyLength()
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetPhoneNb() As String
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetPhoneNb()
            Else
                ' In a String function the Integer -1 is returned as the text "-1".
                Return -1
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetRouteType() As String
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetRouteType()
            Else
                Return -1
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Without an As clause the result is Object, so the fallback comes back as an Integer while
    ''' record 1's value keeps its own type.
    ''' </summary>
    Public Function GetCostPrHour()
        Try
            If Configurations.ContainsKey(1) Then
                Return Configurations(1).GetCostPrHour()
            Else
                Return -1
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetIdent() As String
        Try
            ' Record-2 getters have no fallback. Without record 2 the lookup throws and is
            ' rewrapped.
            Return Configurations(2).GetIdent()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetTOF() As String
        Try
            Return Configurations(2).GetTOF()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetRules() As String
        Try
            Return Configurations(2).GetRules()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetOtherInfo() As String
        Try
            Return Configurations(2).GetOtherInfo()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetACType() As String
        Try
            Return Configurations(2).GetACType()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetEquip() As String
        Try
            Return Configurations(2).GetEquip()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetWTC() As String
        Try
            Return Configurations(2).GetWTC()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetSSR() As String
        Try
            Return Configurations(2).GetSSR()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetRadio() As String
        Try
            Return Configurations(2).GetRadio()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetSurv() As String
        Try
            Return Configurations(2).GetSurv()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetJacket() As String
        Try
            Return Configurations(2).GetJacket()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetDing() As String
        Try
            Return Configurations(2).GetDing()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetCap() As String
        Try
            Return Configurations(2).GetCap()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetCover() As String
        Try
            Return Configurations(2).GetCover()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetDingColour() As String
        Try
            Return Configurations(2).GetDingColour()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Function GetAcftColour() As String
        Try
            Return Configurations(2).GetAcftColour()
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' With an empty dictionary the function ends without a Return and yields 0. A loaded file
    ''' without record 3 throws instead.
    ''' </summary>
    Public Function GetRampMass() As Single
        Try
            If Configurations.Count > 0 Then
                Return Configurations(3).GetRampMass()
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function


    ''' <summary>
    ''' Yields 0 for an empty dictionary or a ConfIndex of 0 or less. A positive index that is not a
    ''' key throws.
    ''' </summary>
    Public Function GetTotalPax(ByVal ConfIndex As Integer) As Integer
        Try
            If Configurations.Count > 0 Then
                If ConfIndex > 0 Then
                    Return Configurations(ConfIndex).TotalPax
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

End Class
