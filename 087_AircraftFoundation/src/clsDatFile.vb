Imports SelnoTix.Legacy
Imports System.IO
Imports System.IO.StreamReader

''' <summary>
''' Provides a class to deal with the .DAT files and global PPS settings.
''' </summary>
''' <remarks></remarks>
Public Class clsDatFile

#Region "Shared procedures"
    ''' <summary>
    ''' Looks if the file exists and returns it.  By default the homepath is searched.
    ''' </summary>
    ''' <param name="Name">Name of the file to be found</param>
    ''' <remarks></remarks>
    Function GetFilename(ByVal Name As String) As String

        Try
            Return GetFilename(Name, False)

        Catch ex As Exception
            ' Wraps the error with a fixed message and keeps the original as InnerException, so
            ' its type survives.
            Throw New Exception("PPSData - clsDatFile", ex)
        End Try
    End Function

    ''' <summary>
    ''' Looks if the file exists and returns it.
    ''' </summary>
    ''' <param name="Name">Name of the file to be found</param>
    ''' <param name="UseHomepath">Is true if the homepath should be used, else it will search in different locations</param>
    ''' <remarks></remarks>
    Public Function GetFilename(ByVal Name As String, ByVal UseHomepath As Boolean) As String
        Dim strFilename As String

        ' A name is used as given only when it contains a backslash and a dot, neither at position
        ' 0, and the file exists. A null Name throws and is wrapped below.
        Try
            ' Specific search path should be given
            If ((Name.IndexOf("\") > 0) And (Name.IndexOf(".") > 0)) AndAlso (System.IO.File.Exists(Name) = True) Then
                GetFilename = Name
            Else
                ' With an extension, the exact name is tried in the homepath, then the temp dir,
                ' then as given. If none exists, everything from the first dot onward is removed,
                ' e.g. "a.b.dat" becomes "a", and the extension search below runs on that.
                If Name.IndexOf(".") > 0 Then
                    ' Get directly to the file search section by removing the extension
                    ' Check homepath
                    If (System.IO.File.Exists(PPSFileSystem.GetHomepath & "\" & Name) = True) Then
                        Return PPSFileSystem.GetHomepath & "\" & Name

                        ' Now search in the TempDir
                    ElseIf (System.IO.File.Exists(PPS2CBSettings.PPSTempDir & "\" & Name) = True) Then
                        Return PPS2CBSettings.PPSTempDir & "\" & Name

                        ' At last check if it's an existing file if not replace the name without extension
                    ElseIf (System.IO.File.Exists(Name) = True) Then
                        Return Name
                    Else
                        Name = Name.Substring(0, Name.IndexOf("."))
                    End If
                End If

                ' Check homepath
                strFilename = PPSFileSystem.GetHomepath & "\" & Name & ".pps"
                ' The homepath and the temp dir prefer .pps over .dat, but the last fallback tries
                ' .dat first.
                If (System.IO.File.Exists(strFilename) = False) Then
                    strFilename = PPSFileSystem.GetHomepath & "\" & Name & ".dat"
                    If (System.IO.File.Exists(strFilename) = False) Then

                        ' Now search in the TempDir
                        strFilename = PPS2CBSettings.PPSTempDir & "\" & Name & ".pps"
                        If (System.IO.File.Exists(strFilename) = False) Then
                            strFilename = PPS2CBSettings.PPSTempDir & "\" & Name & ".dat"
                            If (System.IO.File.Exists(strFilename) = False) Then

                                ' At last check if it's an existing file if not replace the name without extension
                                strFilename = Name & ".dat"
                                If (System.IO.File.Exists(strFilename) = False) Then
                                    strFilename = Name & ".pps"
                                End If
                            End If
                        End If
                    End If
                End If

                ' If no candidate exists, the last one tried is still returned. Callers must check
                ' that the path exists, as LoadSR does.
                GetFilename = strFilename
            End If

        Catch ex As Exception
            Throw New Exception("PPSData - clsDatFile", ex)
        End Try
    End Function

    ''' <summary>
    ''' Loads the given file
    ''' </summary>
    ''' <param name="Name">The filename of the file that will be loaded</param>
    Function LoadSR(ByVal Name As String) As StreamReader
        Dim strFilename As String

        Try
            ' Returns Nothing when no file is found. The caller must check for that and dispose
            ' the reader.
            strFilename = GetFilename(Name)
            If System.IO.File.Exists(strFilename) Then
                Return System.IO.File.OpenText(strFilename)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw New Exception("PPSData - clsDatFile", ex)
        End Try
    End Function

    ''' <summary>
    ''' Loads the given file into a byte array.
    ''' </summary>
    ''' <param name="Filename"></param>
    Public Function LoadByteArray(ByVal Filename As String) As Byte()
        Dim strFilename As String
        Dim byteData(0) As Byte

        Try
            strFilename = GetFilename(Filename)
            If Not System.IO.File.Exists(strFilename) Then
                If IsFileRequired(Filename) Then
                    Throw (New Exception("The file " & Filename & " doesn't exist." + vbNewLine + "The file is required for the program to start."))
                End If
            Else
                ' Open file for reading.
                ' To open file with write permission, use System.IO.FileAccess.Write
                ' To create a write or read/write file, use System.IO.FileAccess.ReadWrite
                ' To specify what other processes can do to the file while you have it open, 
                ' use System.IO.FileShare.None, System.IO.FileShare.Read, 
                ' System.IO.FileShare.Write, and System.IO.FileShare.ReadWrite.
                Dim reader As System.IO.FileStream = System.IO.File.Open(strFilename, _
                System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                ' An upper bound of Length - 1 gives exactly Length bytes; an empty file gives a
                ' bound of -1, which is an empty array. Files longer than Integer.MaxValue bytes
                ' overflow the conversion.
                ReDim byteData(reader.Length - 1)
                reader.Read(byteData, 0, byteData.Length)

                reader.Close()

            End If

            Return byteData

        Catch ex As Exception
            Throw New Exception("PPSData - clsDatFile", ex)
        End Try
    End Function

    ''' <summary>
    ''' Formats the decimals with replacing a dot with a comma or the minus sign
    ''' </summary>
    ''' <param name="strNumber"></param>
    Public Function FormatDecimal(ByVal strNumber As String) As String
        Dim strResult As String

        Try
            ' Converts dot-decimal text to comma-decimal text: "3.25" becomes "3,25", ".5" becomes
            ' "0,5" and "-.5" becomes "-0,5". Every dot is replaced, not only the first.
            strResult = strNumber.Replace(".", ",")
            strResult = strResult.Replace("-,", "-0,")
            If strResult.StartsWith(",") Then strResult = "0" & strResult
            Return strResult

        Catch ex As Exception
            Throw New Exception("PPSData - clsDatFile", ex)
        End Try
    End Function

    ''' <summary>
    ''' Is the file required?
    ''' </summary>
    ''' <param name="Filename"></param>
    Private Function IsFileRequired(ByVal Filename As String) As Boolean
        Dim blnResult As Boolean = False
        Try
            ' Compares the name exactly as passed in, lowercased, so only the names without an
            ' extension match; "ppsapt6.dat" is not treated as required.
            Select Case Filename.ToLower
                Case "ppsapt6", "ppsnav6"
                    blnResult = True
                Case Else
                    blnResult = False
            End Select

            Return blnResult

        Catch ex As Exception
            Throw New Exception("PPSData - clsDatFile", ex)
        End Try
    End Function

#End Region

End Class
