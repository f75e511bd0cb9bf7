' Holds the form's enumerations of unit and option codes, and three helpers: one loads a stored
' configuration name from a file in the common application data folder, one fetches a customer
' settings row from a database, and one rewrites MEL and configuration deviation entries in an XML
' document according to a numeric source option. The helpers do not call one another. Each reports
' failure by logging through dbg and returning False or Nothing rather than throwing.
' ConfigFromRif writes its result into the shared currentConfig field, GetCustSettings replaces
' the shared sql field on every call, and ProcessMelCdl edits the passed document in place.
Imports System.Xml
Imports System.IO.Ports

Partial Class frmMain
    Inherits Form

#Region " Enumerations "
    Public Enum AcceptanceRequirements
        None = 0
        OneOrMore = 1
        TakeoffAndLanding = 2
    End Enum

    ''' <summary>
    ''' Default and None both have the value 0, so converting 0 back to a name can yield either one,
    ''' and comparisons cannot tell them apart; no member has the value 1.
    ''' </summary>
    Public Enum ApTypes
        [Default] = 0
        TakeoffAlt = 2
        DestAlt1 = 3
        DestAlt2 = 4
        RefileDest = 5
        RefileAlt1 = 6
        RefileAlt2 = 7
        EnrouteAlt = 8
        None = 0
    End Enum

    ''' <summary>
    ''' In this and the following unit enums, Invalid is pinned to -1 and the remaining members
    ''' count up from 0, so None is 0, CM is 1 and M is 4; reordering members changes their stored
    ''' numbers.
    ''' </summary>
    Private Enum ArmTypes
        Invalid = -1
        None
        CM
        FT
        [IN]
        M
    End Enum

    Private Enum DistanceTypes
        Invalid = -1
        None
        FT
        M
        NM
        NonSpecific
    End Enum

    Private Enum DirectionTypes
        Invalid = -1
        None
        T
        M
    End Enum

    Private Enum ElevationTypes
        Invalid = -1
        None
        FT
        M
    End Enum


    Private Enum MomentTypes
        Invalid = -1
        None
        CK
        FP
        IP
        MK
    End Enum

    Private Enum PressureTypes
        Invalid = -1
        None
        HPA
        [IN]
    End Enum

    Private Enum SpeedTypes
        Invalid = -1
        None
        KT
        MPS
        FPM
        KPH
    End Enum

    Private Enum TemperatureTypes
        Invalid = -1
        None
        C
    End Enum

    Private Enum WeightTypes
        Invalid = -1
        None
        KG
        LB
    End Enum

    ''' <summary>
    ''' Unlike the unit enums, there is no None member here, and SingleBest and All are set
    ''' explicitly to 0 and 1.
    ''' </summary>
    Private Enum runwaysResultsTypes
        Invalid = -1
        SingleBest = 0
        All = 1
    End Enum


#End Region

    Public Delegate Sub UpdateEventHandler(ByVal weight As String)
    Private Delegate Sub CheckPrevParmsEventHandler()


    ''' <summary>
    ''' Reads the configuration name into currentConfig; callers get the name from that field, not
    ''' from the Boolean result.
    ''' </summary>
    Private Function ConfigFromRif() As Boolean
        Try
            ' Cleared first so that a missing file, an empty file or a read error leaves
            ' currentConfig empty rather than holding a value from an earlier call.
            currentConfig = String.Empty
            Dim fp As String = String.Empty
            Dim fb As Byte()
            ' A missing file throws here, which lands in the Catch block, gets logged and leaves
            ' currentConfig empty.
            fb = My.Computer.FileSystem.ReadAllBytes(My.Computer.FileSystem.CombinePath(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "rif.dat"))
            If fb IsNot Nothing Then
                If fb.Length > 0 Then
                    Dim cc As String = String.Empty
                    For i = 0 To fb.Length - 1
                        ' Each stored byte is inverted as 255 minus its value before becoming a
                        ' character, so a stored byte of 200 yields Chr(55).
                        cc &= Chr(255 - fb(i))
                    Next
                    ' Null characters are dropped and the text is split on carriage returns only,
                    ' so any line feeds stay at the start of the following pieces.
                    cc = cc.Replace(vbNullChar, "")
                    For Each foo In cc.Split(vbCr)
                        If foo.IndexOf("Cfg=") <> -1 Then
                            ' Takes everything after the first "Cfg=" in the piece; if several
                            ' pieces contain it, the last one wins, and a piece "Cfg=ABC" yields
                            ' "ABC".
                            currentConfig = foo.Substring(foo.IndexOf("Cfg=") + "Cfg=".Length)
                        End If
                    Next
                End If
            End If
            Return False
        Catch ex As Exception
            dbg.Log("Could not load default configuration:")
            dbg.Log(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the first matching custsettings row for the operator code, or Nothing when there are
    ''' no rows or the query throws.
    ''' </summary>
    Public Function GetCustSettings(ByVal atcCode As String, ByVal dbServers As List(Of String)) As DataRow
        Try
            ' A new clsSql built from the server list replaces the form's sql field on every call,
            ' so later code using sql talks to these servers.
            sql = New clsSql(dbServers)
            dbg.Log("GetCustSettings: Opened database connection. atcCode =  " & atcCode)
            ' Single quotes in the code are doubled so the value stays inside the quoted SQL
            ' literal, turning O'X into O''X.
            Dim tbl As DataTable = sql.GetTable("SELECT * FROM custsettings WHERE Operator = '" & Replace(atcCode, "'", "''") & "'")
            If tbl IsNot Nothing AndAlso tbl.Rows.Count > 0 Then
                dbg.Log("GetCustSettings: Got settings for " & atcCode)
                ' Only the first row is returned if several rows share the operator code.
                Return tbl.Rows(0)
            Else
                dbg.Log("GetCustSettings: No (NULL) settings, or went 0 row count for " & atcCode)
                Return Nothing
            End If
        Catch sqlEx As Exception
            dbg.Log("GetCustSettings: An error occurred while querying the database for the customer settings:")
            dbg.Log(sqlEx.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the document is skipped or processed, and False only when an exception is
    ''' caught; edits made before the exception stay in the document.
    ''' </summary>
    Private Function ProcessMelCdl(ByRef x As XmlDocument) As Boolean
        Try
            Dim xRoot As XmlElement = x.DocumentElement
            ' Documents whose root RevMaj attribute is missing, non-numeric or below 16 are
            ' returned untouched; RevMaj="15" exits here with True.
            If (Not IsNumeric(xRoot.GetAttribute("RevMaj"))) OrElse (Not CInt(xRoot.GetAttribute("RevMaj")) >= 16) Then Return True
            If Not IsNumeric(basMain.MelCdlSourceOption) Then Return True
            ' Zero, negative or non-numeric options also leave the document unchanged.
            If Not CSng(basMain.MelCdlSourceOption) > 0 Then Return True
            dbg.Log("MelCdlSourceOption index is " & basMain.MelCdlSourceOption)
            ' Only the first Mel element is processed, but GetElementsByTagName on it finds M
            ' elements at any depth below it.
            If x.GetElementsByTagName("Mel").Count > 0 Then
                Dim xMel As XmlElement = x.GetElementsByTagName("Mel")(0)
                ' Any other positive option, such as 5, matches no case and leaves the M texts as
                ' they are.
                Select Case CSng(basMain.MelCdlSourceOption)
                    Case 1
                        dbg.Log("MelCdlSourceOption = Original_Category_ATA_Item")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("M")
                            ' Setting InnerText replaces all existing content of the element;
                            ' elements whose source attribute is empty keep their old text.
                            If xm.GetAttribute("MEL") <> String.Empty Then xm.InnerText = xm.GetAttribute("MEL")
                        Next
                    Case 2
                        dbg.Log("MelCdlSourceOption = ATA_Or_Item_Number_Original_Category")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("M")
                            ' Appends the CURRENT_CAT attribute after a space, so MEL="21-01" with
                            ' CURRENT_CAT="B" becomes "21-01 B".
                            If xm.GetAttribute("MEL") <> String.Empty Then xm.InnerText = xm.GetAttribute("MEL") & " " & xm.GetAttribute("CURRENT_CAT")
                        Next
                    Case 3
                        dbg.Log("MelCdlSourceOption = Current_Category_ATA_Item")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("M")
                            If xm.GetAttribute("NEW") <> String.Empty Then xm.InnerText = xm.GetAttribute("NEW")
                        Next
                    Case 11
                        dbg.Log("MelCdlSourceOption = Missing_Equipment")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("M")
                            If xm.GetAttribute("MEL") <> String.Empty Then
                                ' IndexOf returns -1 when "M" is absent and a positive index when
                                ' it appears later, so any value not starting with "M" gets the
                                ' prefix: "21-01" becomes "M21-01", while "M21-01" is kept.
                                If xm.GetAttribute("MEL").IndexOf("M") <> 0 Then
                                    xm.InnerText = "M" & xm.GetAttribute("MEL")
                                    dbg.Log("After adding M=" & xm.InnerText)
                                Else
                                    xm.InnerText = xm.GetAttribute("MEL")
                                End If
                            End If
                        Next
                    Case 12
                        dbg.Log("MelCdlSourceOption = Missing_Equipment_Original_Category")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("M")
                            If xm.GetAttribute("MEL") <> String.Empty Then
                                If xm.GetAttribute("MEL").IndexOf("M") <> 0 Then
                                    ' With the prefix and category, MEL="21-01" and
                                    ' CURRENT_CAT="B" give "M21-01 B".
                                    xm.InnerText = "M" & xm.GetAttribute("MEL") & " " & xm.GetAttribute("CURRENT_CAT")
                                    dbg.Log("After adding M=" & xm.InnerText)
                                Else
                                    xm.InnerText = xm.GetAttribute("MEL") & " " & xm.GetAttribute("CURRENT_CAT")
                                End If
                            End If
                        Next
                    Case 13
                        dbg.Log("MelCdlSourceOption = Missing_Equipment_New_Category")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("M")
                            If xm.GetAttribute("NEW") <> String.Empty Then
                                If xm.GetAttribute("NEW").IndexOf("M") <> 0 Then
                                    xm.InnerText = "M" & xm.GetAttribute("NEW")
                                    dbg.Log("After adding M=" & xm.InnerText)
                                Else
                                    xm.InnerText = xm.GetAttribute("NEW")
                                End If
                            End If
                        Next
                End Select
            End If
            ' Repeats the same option handling for the first ConfigDeviation element and its C
            ' descendants, using "C" as the prefix in cases 11 to 13.
            If x.GetElementsByTagName("ConfigDeviation").Count > 0 Then
                Dim xMel As XmlElement = x.GetElementsByTagName("ConfigDeviation")(0)
                Select Case CSng(basMain.MelCdlSourceOption)
                    Case 1
                        dbg.Log("MelCdlSourceOption = Original_Category_ATA_Item")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("C")
                            If xm.GetAttribute("MEL") <> String.Empty Then xm.InnerText = xm.GetAttribute("MEL")
                        Next
                    Case 2
                        dbg.Log("MelCdlSourceOption = ATA_Or_Item_Number_Original_Category")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("C")
                            If xm.GetAttribute("MEL") <> String.Empty Then xm.InnerText = xm.GetAttribute("MEL") & " " & xm.GetAttribute("CURRENT_CAT")
                        Next
                    Case 3
                        dbg.Log("MelCdlSourceOption = Current_Category_ATA_Item")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("C")
                            If xm.GetAttribute("NEW") <> String.Empty Then xm.InnerText = xm.GetAttribute("NEW")
                        Next
                    Case 11
                        dbg.Log("MelCdlSourceOption = Missing_Equipment")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("C")
                            If xm.GetAttribute("MEL") <> String.Empty Then
                                ' For C elements the check is for a leading "C", so "34-02"
                                ' becomes "C34-02"; the log text still says M.
                                If xm.GetAttribute("MEL").IndexOf("C") <> 0 Then
                                    xm.InnerText = "C" & xm.GetAttribute("MEL")
                                    dbg.Log("After adding M=" & xm.InnerText)
                                Else
                                    xm.InnerText = xm.GetAttribute("MEL")
                                End If
                            End If
                        Next
                    Case 12
                        dbg.Log("MelCdlSourceOption = Missing_Equipment_Original_Category")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("C")
                            If xm.GetAttribute("MEL") <> String.Empty Then
                                If xm.GetAttribute("MEL").IndexOf("C") <> 0 Then
                                    xm.InnerText = "C" & xm.GetAttribute("MEL") & " " & xm.GetAttribute("CURRENT_CAT")
                                    dbg.Log("After adding M=" & xm.InnerText)
                                Else
                                    xm.InnerText = xm.GetAttribute("MEL") & " " & xm.GetAttribute("CURRENT_CAT")
                                End If
                            End If
                        Next
                    Case 13
                        dbg.Log("MelCdlSourceOption = Missing_Equipment_New_Category")
                        For Each xm As XmlElement In xMel.GetElementsByTagName("C")
                            If xm.GetAttribute("NEW") <> String.Empty Then
                                If xm.GetAttribute("NEW").IndexOf("C") <> 0 Then
                                    xm.InnerText = "C" & xm.GetAttribute("NEW")
                                    dbg.Log("After adding M=" & xm.InnerText)
                                Else
                                    xm.InnerText = xm.GetAttribute("NEW")
                                End If
                            End If
                        Next
                End Select
                ' This suffix runs for every positive option, including ones that matched no case,
                ' and runs after the rewrite so it is appended to the new text.
                For Each xm As XmlElement In xMel.GetElementsByTagName("C")
                    If IsNumeric(xm.GetAttribute("Index")) Then
                        ' The Index value is trimmed before appending, so Index=" 3 " adds " -
                        ' Index 3" to the end of the text.
                        xm.InnerText &= " - Index " & xm.GetAttribute("Index").Trim
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            dbg.Log("Problem processing MELs/CDLs:")
            dbg.Log(ex.Message)
            Return False
        End Try
    End Function


End Class
