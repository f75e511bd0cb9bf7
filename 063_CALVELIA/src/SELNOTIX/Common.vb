' Groups shared helpers: copying file bytes between disk, memory streams and database rows,
' streaming one large database column to an HTTP response or a file in fixed-size chunks, escaping
' strings for URLs and JavaScript, reading the running assembly's version, keeping a scroll
' position across postbacks, and spherical-earth navigation math. Stream-based helpers turn
' streams into byte arrays through Convert.ConvertStreamToByteBuffer and then pass those arrays to
' the buffer-based writers. Every database helper opens its own connection and closes it before
' returning. Database writes look up a row by FILEID and insert one only when none matches.
' FindCALVELIA depends on GetHeadTailWindComponent, and clsCALVELIA holds the inputs and result of
' one such calculation.
Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports System.Data.SqlClient
Imports System.Reflection

Namespace SELNOTIX
    ''' <summary>
    ''' Static file and BLOB helpers. Each method opens and closes its own file handle or
    ''' connection, so calls share no state and can be made in any order.
    ''' </summary>
    Public Class FileIO
        ''' <summary>
        ''' Reads line by line and appends vbCrLf after every line, so line endings come out as CRLF
        ''' and a last line without a newline still gets one. For example, "a" LF "b" becomes "a"
        ''' CRLF "b" CRLF, and an empty file gives "".
        ''' </summary>
        Public Shared Function ReadTextFile2(ByVal Fullpath As String) As String
            Dim CompleteText As New StringBuilder
            Dim s As String
            Dim sr As StreamReader = Nothing
            Try
                sr = File.OpenText(Fullpath)
                Do
                    s = sr.ReadLine()
                    ' ReadLine returns Nothing only at end of stream; a blank line comes back as
                    ' "" and still gets its CRLF.
                    If s Is Nothing Then Exit Do
                    CompleteText.Append(s)
                    CompleteText.Append(vbCrLf)
                Loop
                Return CompleteText.ToString()

            Catch ex As Exception When TypeOf ex Is FileNotFoundException OrElse TypeOf ex Is DirectoryNotFoundException
                Throw (New FileNotFoundException("The file " + Fullpath + " was not found"))
            Finally
                ' Finally also runs after the Return above, so the reader is closed on the success
                ' path as well as on errors.
                If sr IsNot Nothing Then sr.Close()
            End Try
        End Function
        Public Shared Function ReadFileFromDisk(ByVal FilePath As String) As Byte()
            Dim br As BinaryReader = Nothing
            Dim fs As FileStream = Nothing
            Try
                fs = New FileStream(FilePath, FileMode.Open)
                br = New BinaryReader(fs)
                ' The whole file is read in one call whose count is the length taken when the
                ' stream opened. With Option Strict off, that Long is narrowed to Integer, so a
                ' file longer than Integer.MaxValue bytes overflows.
                Return br.ReadBytes(fs.Length)
            Catch fne As FileNotFoundException
                Throw fne
            Catch dne As DirectoryNotFoundException
                Throw dne
            Catch e As Exception
                Throw e
            Finally
                If br IsNot Nothing Then br.Close()
                If fs IsNot Nothing Then fs.Close()
            End Try
        End Function
        Public Enum OutputType
            Http
            File
        End Enum
        ''' <summary>
        ''' Returns the FILEDATA bytes of the first row whose FILEID matches, or Nothing when no row
        ''' matches, because the function result is then never assigned. The table name is inserted
        ''' into the SQL text exactly as passed.
        ''' </summary>
        Public Shared Function ReadFileFromDatabase(ByVal db As DataBases, ByVal tableName As String, ByVal FileID As String) As Byte()
            Dim conn As ADODB.Connection = DataBase.ADODBSqlConnection(db)
            Dim rs As New ADODB.Recordset
            ' Doubling single quotes keeps the id inside the SQL literal, so O'Neil is sent as
            ' 'O''Neil'.
            rs = conn.Execute("SELECT FILEDATA FROM " & tableName & " WHERE FILEID='" & Replace(FileID, "'", "''") & "'")
            If Not rs.EOF Then
                ReadFileFromDatabase = rs.Fields("FILEDATA").GetChunk(rs.Fields("FILEDATA").ActualSize)
            End If
            rs.Close()
            conn.Close()
        End Function
        ''' <summary>
        ''' Updates the row with this FILEID, or adds one when none exists. The DISPLAYTIME column
        ''' receives the Displayname argument. The function has no declared type and always returns
        ''' Nothing.
        ''' </summary>
        Public Shared Function SaveFileToDatabase(ByVal db As DataBases, ByVal FileID As String, ByVal TableName As String, ByVal Displayname As String, ByVal b() As Byte)
            Dim conn As ADODB.Connection = DataBase.ADODBSqlConnection(db)
            Dim rs As New ADODB.Recordset
            SaveFileToDatabase = Nothing
            ' Debug.WriteLine is compiled only into debug builds, so release builds skip this
            ' trace.
            System.Diagnostics.Debug.WriteLine("Select * from " & TableName & " WHERE FILEID='" & Replace(FileID, "'", "''") & "'")
            ' A keyset cursor with optimistic locking makes the recordset updatable, which AddNew
            ' and Update below require.
            rs.Open("Select * from " & TableName & " WHERE FILEID='" & Replace(FileID, "'", "''") & "'", conn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF Then
                rs.AddNew()
            End If
            rs.Fields("FILEID").Value = FileID
            rs.Fields("DISPLAYTIME").Value = Displayname
            ' AppendChunk is called once per save; by ADO's rules, the first chunk written after a
            ' record is edited replaces the field's previous data.
            rs.Fields("FILEDATA").AppendChunk(b)
            rs.Update()
            rs.Close()
            conn.Close()
        End Function
        ''' <summary>
        ''' Produces one character per byte. Chr maps bytes 0 to 127 directly and higher bytes
        ''' through the system ANSI code page, so bytes 72 and 105 give "Hi".
        ''' </summary>
        Public Shared Function ReadBinFileAsString(ByVal FilePath As String) As String
            Dim br As BinaryReader = Nothing
            Dim fs As FileStream = Nothing
            Try
                fs = New FileStream(FilePath, FileMode.Open)
                br = New BinaryReader(fs)
                Dim sb As New System.Text.StringBuilder
                ' The loop bound comes from FileLen on the path, read once before the loop, not
                ' from the open stream.
                For i As Integer = 0 To FileLen(FilePath) - 1
                    sb.Append(Chr(br.ReadByte))
                Next
                Return sb.ToString()
            Catch fne As FileNotFoundException
                Throw fne
            Catch dne As DirectoryNotFoundException
                Throw dne
            Catch e As Exception
                Throw e
            Finally
                If br IsNot Nothing Then br.Close()
                If fs IsNot Nothing Then fs.Close()
            End Try
        End Function
        ''' <summary>
        ''' Selects between truncating and appending in SaveTextFile.
        ''' </summary>
        Public Enum SaveType
            Overwrite
            Append
        End Enum

        ''' <summary>
        ''' Unlike ReadTextFile2, returns the content with its line endings untouched.
        ''' Encoding.Default is the system ANSI code page, although a byte order mark at the start
        ''' still makes the reader pick the marked encoding. It is fully qualified because the
        ''' Encoding class in this namespace would otherwise be found first.
        ''' </summary>
        Public Shared Function ReadTextFile(ByVal filename As String) As String
            Using s As New StreamReader(filename, System.Text.Encoding.Default)
                Return s.ReadToEnd()
            End Using
        End Function
        ''' <summary>
        ''' Append creates the file if it is missing and adds to its end; Overwrite truncates it.
        ''' StreamWriter without an encoding argument writes UTF-8 with no byte order mark, not the
        ''' ANSI encoding that ReadTextFile uses. Any other SaveType value writes nothing, and the
        ''' result is always Nothing.
        ''' </summary>
        Public Shared Function SaveTextFile(ByVal filename As String, ByVal FileContent As String, ByVal Type As SaveType)
            Dim s As StreamWriter
            Select Case Type
                Case SaveType.Append
                    s = New StreamWriter(filename, True)
                    s.Write(FileContent)
                    s.Close()
                Case SaveType.Overwrite
                    s = New StreamWriter(filename, False)
                    s.Write(FileContent)
                    s.Close()
            End Select

        End Function
        ''' <summary>
        ''' FileMode.CreateNew throws an IOException when the file already exists, so this never
        ''' replaces a file; IOWriteBuffer does. An empty array creates an empty file.
        ''' </summary>
        Public Shared Function SaveBinaryFile(ByVal filename As String, ByVal b() As Byte)
            Dim s As FileStream
            Dim m As New MemoryStream(b, 0, b.Length)
            s = New FileStream(filename, FileMode.CreateNew)
            m.WriteTo(s)
            m.Close()
            s.Close()
            s = Nothing
            m = Nothing
        End Function

        Public Shared Function FileExist(ByVal filename As String) As Boolean
            Return File.Exists(filename)
        End Function
        ''' <summary>
        ''' Makes two conversions: the file goes into a memory stream and then back into a byte
        ''' array.
        ''' </summary>
        Public Shared Function IOReadBuffer(ByVal filePath As String) As Byte()
            Return (Convert.ConvertStreamToByteBuffer(IOReadStream(filePath)))
        End Function
        ''' <summary>
        ''' Loads the whole file into memory and closes the file before returning, so the caller
        ''' gets a stream that holds no file lock. The caller owns the returned stream and must
        ''' close it.
        ''' </summary>
        Public Shared Function IOReadStream(ByVal FilePath As String) As Stream
            Dim outStream As FileStream = New FileStream(FilePath, FileMode.Open)
            Dim streamBuffer As Byte() = Convert.ConvertStreamToByteBuffer(outStream)
            Dim inStream As MemoryStream = New MemoryStream(streamBuffer)
            outStream.Close()
            Return inStream
        End Function
        ''' <summary>
        ''' Closes the caller's stream after copying it, so s cannot be used afterwards. The target
        ''' file is created or truncated through IOWriteBuffer. It returns True or throws.
        ''' </summary>
        Public Shared Function IOWriteStream(ByVal FilePath As String, ByVal s As IO.Stream) As Boolean
            Dim iStream As Byte() = Convert.ConvertStreamToByteBuffer(s)
            FileIO.IOWriteBuffer(FilePath, iStream)
            s.Close()
            Return True
        End Function

        ''' <summary>
        ''' FileMode.Create truncates an existing file or creates a new one.
        ''' </summary>
        Public Shared Function IOWriteBuffer(ByVal FilePath As String, ByVal b() As Byte) As Boolean
            Dim outStream As System.IO.FileStream = New FileStream(FilePath, FileMode.Create)
            outStream.Write(b, 0, b.Length)
            outStream.Close()
            Return True
        End Function

        ''' <summary>
        ''' Connects to catalog FILES on the local server with credentials from My.Settings. When
        ''' the row exists, the data is returned and FileInfo's metadata properties are filled from
        ''' it, which is why FileInfo is passed ByRef. When no row exists, the result is Nothing and
        ''' FileInfo is left unchanged.
        ''' </summary>
        Public Shared Function DBReadBuffer(ByRef FileInfo As FileInfoClass) As Byte()
            Dim conn As New ADODB.Connection
            conn.Provider = "sqloledb"
            conn.Properties("Data Source").Value = "localhost"
            conn.Properties("Initial Catalog").Value = "FILES"
            conn.Properties("User ID").Value = My.Settings.DataBaseUser
            conn.Properties("Password").Value = My.Settings.FileIODataBasePassword
            conn.Open()
            Dim rs As New ADODB.Recordset
            rs = conn.Execute("SELECT * FROM files WHERE FILEID='" & Replace(FileInfo.FileID, "'", "''") & "'")
            If Not rs.EOF Then
                DBReadBuffer = rs.Fields("FILEDATA").GetChunk(rs.Fields("FILEDATA").ActualSize)
                FileInfo.FileCommand = rs.Fields("FileCommand").Value
                FileInfo.FileDescription = rs.Fields("FileDescription").Value
                FileInfo.FileID = FileInfo.FileID
                FileInfo.FileName = rs.Fields("FileName").Value
                FileInfo.FileTime = rs.Fields("FileTime").Value
                FileInfo.FileUser = rs.Fields("FileUser").Value
                FileInfo.FilePath = rs.Fields("FilePath").Value
                FileInfo.FileCompressionType = rs.Fields("FileCompressionType").Value

            End If
            rs.Close()
            conn.Close()
        End Function
        ''' <summary>
        ''' Same connection as the overload above, but only FILEDATA is fetched and no metadata is
        ''' returned; the result is Nothing when the id is not found.
        ''' </summary>
        Public Shared Function DBReadBuffer(ByVal fileid As String) As Byte()
            Dim conn As New ADODB.Connection
            conn.Provider = "sqloledb"
            conn.Properties("Data Source").Value = "localhost"
            conn.Properties("Initial Catalog").Value = "FILES"
            conn.Properties("User ID").Value = My.Settings.DataBaseUser
            conn.Properties("Password").Value = My.Settings.FileIODataBasePassword
            conn.Open()
            Dim rs As New ADODB.Recordset
            rs = conn.Execute("SELECT FILEDATA FROM files WHERE FILEID='" & Replace(fileid, "'", "''") & "'")
            If Not rs.EOF Then
                DBReadBuffer = rs.Fields("FILEDATA").GetChunk(rs.Fields("FILEDATA").ActualSize)
            End If
            rs.Close()
            conn.Close()
        End Function
        ''' <summary>
        ''' When the id is not found, b is Nothing and the MemoryStream constructor throws
        ''' ArgumentNullException.
        ''' </summary>
        Public Shared Function DBReadStream(ByVal fileid As String) As Stream
            Dim b As Byte() = DBReadBuffer(fileid)
            Dim s As Stream
            s = New IO.MemoryStream(b)
            Return s
        End Function

        ''' <summary>
        ''' Upserts into the files table by FileID, writing the data and every metadata column from
        ''' FileInfo. Values left empty in FileInfo overwrite what an existing row held. Errors
        ''' propagate; otherwise the result is True.
        ''' </summary>
        Public Shared Function DBWriteBuffer(ByVal b() As Byte, ByVal FileInfo As FileInfoClass) As Boolean
            Dim conn As New ADODB.Connection
            conn.Provider = "sqloledb"
            conn.Properties("Data Source").Value = "localhost"
            conn.Properties("Initial Catalog").Value = "FILES"
            conn.Properties("User ID").Value = My.Settings.DataBaseUser
            conn.Properties("Password").Value = My.Settings.FileIODataBasePassword
            conn.Open()
            Dim rs As New ADODB.Recordset
            rs.Open("Select * from FILES WHERE FILEID='" & Replace(FileInfo.FileID, "'", "''") & "'", conn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            ' A new row is added only when the lookup finds none, so saving the same FileID twice
            ' updates one row instead of adding a duplicate.
            If rs.EOF Then rs.AddNew()
            rs.Fields("FILEID").Value = FileInfo.FileID
            rs.Fields("FileDescription").Value = FileInfo.FileDescription
            rs.Fields("FILEDATA").AppendChunk(b)
            rs.Fields("FileName").Value = FileInfo.FileName
            rs.Fields("FileTime").Value = FileInfo.FileTime
            rs.Fields("FileCommand").Value = FileInfo.FileCommand
            rs.Fields("FileUser").Value = FileInfo.FileUser
            rs.Fields("FilePath").Value = FileInfo.FilePath
            rs.Fields("FileCompressionType").Value = FileInfo.FileCompressionType
            rs.Update()
            rs.Close()
            conn.Close()
            Return True
        End Function
        ''' <summary>
        ''' Only FileID and FileDescription are set; the other metadata columns receive whatever
        ''' defaults FileInfoClass gives its properties.
        ''' </summary>
        Public Shared Function DBWriteBuffer(ByVal b() As Byte, ByVal FileId As String, ByVal Description As String) As Boolean
            Dim fileinfo As New FileInfoClass With {.FileID = FileId}
            fileinfo.FileDescription = Description
            Return FileIO.DBWriteBuffer(b, fileinfo)
        End Function
        ''' <summary>
        ''' The string is encoded with the ANSI code page before storing, so characters that code
        ''' page cannot represent are stored as '?'.
        ''' </summary>
        Public Shared Function DBWriteStream(ByVal s As String, ByVal FileInfo As FileInfoClass) As Boolean
            Return FileIO.DBWriteBuffer(System.Text.Encoding.Default.GetBytes(s), FileInfo)
        End Function

        Public Shared Function DBWriteStream(ByVal s As System.IO.Stream, ByVal FileId As String, ByVal Description As String) As Boolean
            'this call must save the stream UNCOMPRESSED to the database.
            Return FileIO.DBWriteBuffer(Convert.ConvertStreamToByteBuffer(s), FileId, Description)
        End Function

        ''' <summary>
        ''' Reads one BLOB column in two steps. First it gets a text pointer and the byte length
        ''' into output parameters. Then it issues READTEXT repeatedly with an advancing offset and
        ''' copies each chunk to the HTTP response or to a new file, so the whole value is never
        ''' held in memory. sSQLWhereClause is inserted verbatim and must include its WHERE keyword.
        ''' If it matches several rows, the variables keep the values of the last row SQL Server
        ''' assigns.
        ''' </summary>
        Public Shared Sub OutputDbBLOB(ByVal eASDatabase As DataBases, _
                                       ByVal sSQLTableName As String, _
                                       ByVal sSQLBLOBFieldName As String, _
                                       ByVal sSQLWhereClause As String, _
                                       Optional ByVal eOutputTo As DataBase.OutputType = DataBase.OutputType.Http, _
                                       Optional ByVal sDestFilePath As String = "", _
                                       Optional ByVal sContentType As String = "Pdf", _
                                       Optional ByVal iBUFFER_LENGTH As Int32 = 32768)
            ' // Open connection to the database
            Dim objConn As SqlClient.SqlConnection = DataBase.SqlConnection(eASDatabase)
            ' Declared before Try so that Finally can close the file even when a step fails.
            Dim fsOutputFile As FileStream = Nothing
            Try
            Dim prmReadPointer As SqlParameter
            Dim prmOffset As SqlParameter
            Dim prmSize As SqlParameter

            ' // Launch query
            Dim cmdGetBlobPointer As SqlCommand = New SqlCommand
            cmdGetBlobPointer.Connection = objConn
            ' With field FILEDATA, table FILES and clause "WHERE FILEID='x'", this sends SELECT
            ' @Pointer=TEXTPTR(FILEDATA), @Length=DataLength(FILEDATA) FROM FILES WHERE
            ' FILEID='x'.
            cmdGetBlobPointer.CommandText = "SELECT @Pointer=TEXTPTR(" & sSQLBLOBFieldName & "), " & "@Length=DataLength(" & sSQLBLOBFieldName & ") " & "FROM " & sSQLTableName & " " & sSQLWhereClause
            Dim prmPointer As SqlParameter = cmdGetBlobPointer.Parameters.Add("@Pointer", SqlDbType.VarBinary, 100)
            prmPointer.Direction = ParameterDirection.Output

            Dim nLength As SqlParameter = cmdGetBlobPointer.Parameters.Add("@Length", SqlDbType.Int)
            nLength.Direction = ParameterDirection.Output

            cmdGetBlobPointer.ExecuteNonQuery()

            ' The pointer stays NULL when no row matched or the column is NULL; returning here
            ' still runs Finally, which closes the connection again.
            If prmPointer.Value Is System.DBNull.Value Then
                objConn.Close()
                Return
            End If

            ' // Create "Read Text" command
            Dim cmdReadImage As SqlCommand = New SqlCommand
            cmdReadImage.Connection = objConn
            ' READTEXT takes the pointer, a zero-based byte offset and a byte count, which are
            ' bound on each pass of the loop below.
            cmdReadImage.CommandText = "READTEXT " & sSQLTableName & "." & sSQLBLOBFieldName & " " & "@Pointer @Offset @Size HOLDLOCK"
            prmReadPointer = cmdReadImage.Parameters.Add("@Pointer", SqlDbType.Binary, 16)
            prmOffset = cmdReadImage.Parameters.Add("@Offset", SqlDbType.Int)
            prmSize = cmdReadImage.Parameters.Add("@Size", SqlDbType.Int)

            Dim drReader As SqlDataReader

            ' // If the image will be output to file, create the new file
            If eOutputTo = DataBase.OutputType.File Then
                ' // Open file for writing data
                fsOutputFile = New FileStream(sDestFilePath, FileMode.Create, FileAccess.Write)
            End If

            ' // Setup parameters
            Dim nOffsetValue As Integer = 0
            prmOffset.Value = nOffsetValue
            ' The buffer holds one chunk, 32768 bytes by default. Only the first prmSize bytes of
            ' it are valid after each read.
            Dim arrBuffer(iBUFFER_LENGTH - 1) As Byte

            ' // If output to a browser, set the content type
            If eOutputTo = DataBase.OutputType.Http Then
                ' The default sContentType gives "application/Pdf"; it is set before the first
                ' Flush, because headers are sent with the first flushed chunk.
                System.Web.HttpContext.Current.Response.ContentType = "application/" & sContentType
            End If

            ' // Loop and stream all data in chunks, until all data is read
            Do
                With cmdReadImage
                    prmReadPointer.Value = prmPointer.Value
                    ' Worked example with length 70000 and buffer 32768: the loop reads 32768
                    ' bytes at offset 0, 32768 at 32768, and then 70000-65536=4464 at 65536, after
                    ' which the offset equals the length and the loop stops. The loop body always
                    ' runs once, so a zero-length value makes one pass that writes nothing.
                    If (nOffsetValue + iBUFFER_LENGTH) >= nLength.Value Then
                        ' // Remaining data is < the buffer size -> only read the remaining bytes
                        prmSize.Value = nLength.Value - nOffsetValue
                    Else
                        ' // Read another block of data
                        prmSize.Value = iBUFFER_LENGTH
                    End If

                    ' // Read an image chunk
                    drReader = cmdReadImage.ExecuteReader(CommandBehavior.SingleResult)
                    drReader.Read()
                    ' Copies the single returned value from column 0 into the start of the buffer.
                    drReader.GetBytes(0, 0, arrBuffer, 0, prmSize.Value)
                    drReader.Close()

                    ' // Output the buffer either to a physical file or out though the response object
                    Select Case eOutputTo
                        Case DataBase.OutputType.Http
                            With HttpContext.Current
                                .Response.OutputStream.Write(arrBuffer, 0, prmSize.Value)
                                ' Flushing after each chunk sends data to the client as it is read
                                ' instead of buffering the whole response.
                                .Response.Flush()
                            End With
                        Case DataBase.OutputType.File
                            fsOutputFile.Write(arrBuffer, 0, prmSize.Value)
                    End Select

                    ' // Increment counter and offset
                    nOffsetValue = nOffsetValue + prmSize.Value
                    ' The new offset is bound for the next READTEXT; the pointer is bound again at
                    ' the top of each pass.
                    prmOffset.Value = nOffsetValue
                End With

            Loop While nOffsetValue < nLength.Value

            Finally
            ' // Clean up, close all connections...
            If fsOutputFile IsNot Nothing Then
                ' // Close file
                fsOutputFile.Close()
            End If

            objConn.Close()
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Static escaping helpers. Inside this namespace the unqualified name Encoding resolves to
    ''' this class, which is why other code here qualifies System.Text.Encoding in full.
    ''' </summary>
    Public Class Encoding
        Public Shared Function UrlEncodePlusSafe(ByVal sQueryStringContainingPlusSignsOrNot As String) As String

            'Replace plus signs in files as well, because although they are a part of the encoding on the server side it's not allowed to use them ...in the querystring on this side
            Dim sTempStr As String = sQueryStringContainingPlusSignsOrNot
            ' UrlEncode("+") gives "%2b", and the outer UrlEncode then turns its "%" into "%25".
            ' "a+b c" therefore becomes "a%252b+c", so a plus needs two decodings to reappear
            ' while the space needs one.
            Dim sTempStr2 As String = Replace(sTempStr, "+", HttpUtility.UrlEncode("+"))
            Return HttpUtility.UrlEncode(sTempStr2)
        End Function

        'This whole function should probably be in it's own namespace, as this does not really make sense for a FileIO type.. 
        'It's an ugly hack because you can't urlencode via the client because you don't know what charset to use, and well.. i tried unsuccessfully
        'changing the charset to iso-8859-1 on the server, and still server.JavaScriptEncode does not work the way you want it to. (such as + -> %2b)
        Public Shared Function EncodeJSSafe(ByVal sStrWQuotesAndOrBackSlashOrNot As String) As String
            'replaces \ with \\, is safe for JS side eval'ing since sfuff like \n and \r (typed in textfiles) my thereafter be treated literally
            'However, you may have performance dips, should be only be used when you absolutely have to
            Dim sRetStr As String = sStrWQuotesAndOrBackSlashOrNot
            ' Backslashes are doubled first; if quotes were escaped first, their new backslashes
            ' would be doubled too. It's "x\y" becomes It\'s \"x\\y\", while newline characters
            ' pass through unchanged.
            sRetStr = Replace(sRetStr, "\", "\\")
            sRetStr = Replace(sRetStr, "'", "\'")
            sRetStr = Replace(sRetStr, Chr(34), "\" & Chr(34))
            Return sRetStr
        End Function
    End Class

    ''' <summary>
    ''' Each instance reads the version resource of the assembly that contains this code, through
    ''' field initializers at construction. The numeric parts are converted implicitly to strings.
    ''' </summary>
    Public Class ReadAssemblyInfo
        'This is a class that will skip all that need to write old C-style API code.
        Private sFileMajorPart_CLS As String = _
        FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileMajorPart()
        Private sFileMinorPart_CLS As String = _
        FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileMinorPart()
        Private sFileBuildPart_CLS As String = _
        FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileBuildPart()
        ''' <summary>
        ''' This is the version string exactly as stored in the resource, so it can include a
        ''' revision part or a different format than ShortFileVersion.
        ''' </summary>
        Private sFileVersion As String = _
        FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileVersion()
        Private sShortFileVersion As String = sFileMajorPart_CLS & "." & sFileMinorPart_CLS & "." & sFileBuildPart_CLS
        ''' <summary>
        ''' Properties declared without As are typed Object, so callers receive the strings as
        ''' Object.
        ''' </summary>
        Public ReadOnly Property FileVersionMajorPart
            Get
                Return sFileMajorPart_CLS
            End Get
        End Property

        Public ReadOnly Property FileVersionMinorPart
            Get
                Return sFileMinorPart_CLS
            End Get
        End Property

        Public ReadOnly Property FileVersionBuildPart
            Get
                Return sFileBuildPart_CLS
            End Get
        End Property

        Public ReadOnly Property FileVersion
            Get
                Return sFileVersion
            End Get
        End Property

        Public ReadOnly Property ShortFileVersion
            Get
                Return sShortFileVersion
            End Get
        End Property

    End Class

    Public Class WebUI
        ''' <summary>
        ''' oContext is late-bound and must offer RegisterHiddenField, RegisterStartupScript,
        ''' IsPostBack and Request, as an ASP.NET Page does. The hidden field must sit in the page's
        ''' first form, because the script writes document.forms[0]. sFormID is pasted into the
        ''' script as a JavaScript expression, so it must name an element reachable by that global
        ''' name.
        ''' </summary>
        Public Shared Sub RetainScrollPos(ByRef oContext As Object, ByVal sFormID As String)
            Dim strScript1 As New System.Text.StringBuilder
            Dim strScript2 As New System.Text.StringBuilder
            oContext.RegisterHiddenField("__SCROLLLOC", "0")
            ' Build javaScript to "remember" scroll position
            strScript1.Append("<script language='javascript'>")
            strScript1.Append("function SaveScrollLocation () {")
            strScript1.Append("     document.forms[0].__SCROLLLOC.value = " & sFormID & ".scrollTop;")
            strScript1.Append("}")
            strScript1.Append(sFormID & ".onscroll=SaveScrollLocation ;")
            strScript1.Append("</script>")

            ' Register javaScript
            oContext.RegisterStartupScript("saveScroll", strScript1.ToString)

            ' If the page is being loaded for a postback, position the scroll
            If (oContext.IsPostBack) Then
                strScript2.Append("<script language='javascript'>")
                strScript2.Append("function SetScrollLocation () {")
                ' Val reads the leading number of the posted value, so "125abc" gives 125, while a
                ' missing or non-numeric value gives 0 and scrolls back to the top.
                strScript2.Append("     " & sFormID & ".scrollTop = " & Val(CStr(oContext.Request("__SCROLLLOC"))) & ";")
                strScript2.Append("}")
                strScript2.Append(sFormID & ".onload=SetScrollLocation ;")
                strScript2.Append("</script>")

                ' Register javaScript
                oContext.RegisterStartupScript("setScroll", strScript2.ToString)
            End If
        End Sub
    End Class
End Namespace

''' <summary>
''' Treats the earth as a sphere of radius 3437.7467707849396 nm, which is 10800/π, so one
''' arc-minute equals one nautical mile. Angles are given in degrees.
''' </summary>
Public Class Calculator
    ''' <summary>
    ''' Uses the spherical law of cosines. From (0,0) to (0,1) the central angle is π/180, which
    ''' gives 60 nm. For identical or very close points, rounding can push the Acos argument just
    ''' above 1, and Math.Acos then returns NaN rather than 0.
    ''' </summary>
    Public Shared Function FindGCDistanceInNM(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double) As Double
        Try
            'Betrakta jorden som klot med radie 3437.74677 nm.

            'convert to radians, since this is the unit Math.Acos takes as input.
            lat1 = Math.PI * lat1 / 180
            lat2 = Math.PI * lat2 / 180
            lon1 = Math.PI * lon1 / 180
            lon2 = Math.PI * lon2 / 180

            Dim t As Double
            t = Math.Acos(Math.Sin(lat1) * Math.Sin(lat2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Cos(lon1 - lon2))
            'convert to nm, istället för radie 1 har vi nu radie 3437.74677.
            Return t * 3437.7467707849396
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Same central angle as FindGCDistanceInNM without the radius scaling; multiplying by
    ''' 3437.7467707849396 gives nautical miles.
    ''' </summary>
    Public Shared Function FindGCDistanceInRadians(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double) As Double
        Try
            'convert to radians, since this is the unit Math.Acos takes as input.
            lat1 = Math.PI * lat1 / 180
            lat2 = Math.PI * lat2 / 180
            lon1 = Math.PI * lon1 / 180
            lon2 = Math.PI * lon2 / 180

            Dim t As Double
            t = Math.Acos(Math.Sin(lat1) * Math.Sin(lat2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Cos(lon1 - lon2))
            Return t
        Catch e As Exception
            Throw e
        End Try
    End Function
    ''' <summary>
    ''' Projects the wind speed onto the angle between windDirection and course. The result is
    ''' positive when the two are equal and negative when they are opposite: speed 20 with 180 and
    ''' 180 gives 20, with 0 and 180 gives -20, and with 90 and 180 gives 0.
    ''' </summary>
    Public Shared Function GetHeadTailWindComponent(ByVal windSpeed As Integer, ByVal windDirection As Double, ByVal course As Double) As Integer
        windDirection = (2 * Math.PI / 360) * windDirection
        course = (2 * Math.PI / 360) * course

        ' Int rounds toward negative infinity, so 0.3 becomes 0 but -0.3 becomes -1.
        GetHeadTailWindComponent = Int(windSpeed * Math.Cos(windDirection - course))
    End Function
    ''' <summary>
    ''' Returns a course in degrees. A start at the north pole gives 180 and at the south pole gives
    ''' 360, and a due-north course is reported as 360, never 0. Worked example: from (0,0) to
    ''' (0,1), sin(lon2-lon1) is positive, the Acos term is π/2 and the result is 2π-π/2, which is
    ''' 270. Identical points pass the early checks and give NaN, because sin(t) is 0 in the
    ''' divisor.
    ''' </summary>
    Public Shared Function FindGCCourse(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double) As Double
        Dim t As Double
        Dim t2 As Double

        Try
            If (Math.Abs(lat1) = 90) Then 'Starting from N or S Pole?
                If (lat1 > 0) Then
                    Return 180
                Else
                    Return 360
                End If
            End If

            If (lon1 = lon2 AndAlso lat1 > lat2) Then  'True due South?
                Return 180
            End If

            If (lon1 = lon2 AndAlso lat2 > lat1) Then 'True due North?
                Return 360
            End If
            lat1 = Math.PI * lat1 / 180
            lat2 = Math.PI * lat2 / 180
            lon1 = Math.PI * lon1 / 180
            lon2 = Math.PI * lon2 / 180

            t = Math.Acos(Math.Sin(lat1) * Math.Sin(lat2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Cos(lon1 - lon2))
            If (Math.Sin(lon2 - lon1) < 0) Then
                FindGCCourse = Math.Acos((Math.Sin(lat2) - Math.Sin(lat1) * Math.Cos(t)) / (Math.Sin(t) * Math.Cos(lat1)))
            Else
                t2 = Math.Acos((Math.Sin(lat2) - Math.Sin(lat1) * Math.Cos(t)) / (Math.Sin(t) * Math.Cos(lat1)))
                FindGCCourse = ((2 * Math.PI) - t2)
            End If

            FindGCCourse = FindGCCourse * (180.0 / Math.PI)
        Catch e As Exception
            Throw e
        End Try
    End Function
    ''' <summary>
    ''' Scales the distance by tas/(tas-hwt). With tas 400, wind 20 from 180 and distance 100, a
    ''' GCcourse of 180 gives hwt 20 and about 105.26, while a GCcourse of 0 gives hwt -20 and about
    ''' 95.24. When hwt equals tas, the floating division returns Infinity instead of throwing.
    ''' </summary>
    Public Shared Function FindCALVELIA(ByVal tas As Integer, ByVal windSpeed As Integer, ByVal GCcourse As Double, ByVal windDirection As Integer, ByVal distance As Double) As Double
        'Tas is tas in knots (for example 400)
        'windSpeed is in windknots (for example 20)
        'course is in degrees (for example 200 = heading sw)
        'windirection is in degrees (for example 180 = coming from south going north)
        'distance is in nm
        ' TAR INTE HÄNSYN TILL ROTATION AKA CORIOLIS-FORCE, det kan leda till fel på upp till 2 grader. Därför blir det inte alls helt exakt beräknat.

        '* new model
        Dim hwt As Integer = GetHeadTailWindComponent(windSpeed, windDirection, 360 - GCcourse)

        FindCALVELIA = distance * tas / (tas - hwt)
    End Function
    ''' <summary>
    ''' Builds a spherical triangle whose sides are the distance and a wind drift of
    ''' distance*windSpeed/groundSpeed, with the included angle between the drift direction and the
    ''' course, and returns the third side in nm. With distance 100, wind 20 and ground speed 400,
    ''' the drift is 5: an angle of 0 gives 95 and an angle of 180 gives 105. Because cosine is
    ''' symmetric, an angle of 350 acts like 10.
    ''' </summary>
    Public Shared Function FindCALVELIAOld(ByVal groundSpeed As Integer, ByVal windSpeed As Integer, ByVal course As Double, ByVal windDirection As Integer, ByVal distance As Double) As Double
        Dim calvelia As Double
        Try
            'Tas is groundspeed in knots (for example 400)
            'windSpeed is in windknots (for example 20)
            'course is in degrees (for example 200 = heading sw)
            'windirection is in degrees (for example 180 = coming from south going north)
            'distance is in nm
            ' TAR INTE HÄNSYN TILL ROTATION AKA CORIOLIS-FORCE, det kan leda till fel på upp till 2 grader. Därför blir det inte alls helt exakt beräknat.
            '* new model
            Dim hwt As Integer = GetHeadTailWindComponent(windSpeed, windDirection, 360 - course)

            'Check drift direction = windir+180mod360
            Dim driftdir As Double = (windDirection + 180) Mod 360

            'Check angle between a and b
            Dim ab As Integer = Math.Abs(driftdir - course)

            'Calculate calvelia
            'convert to radians
            Dim gamma As Double = (2 * Math.PI / 360) * ab

            'calculate drift
            Dim drift As Double = distance * windSpeed / groundSpeed

            'calculate geometrically. (se cosinus-regeln).
            Dim distanceArc As Double = distance / 3437.7467707849396
            Dim driftArc As Double = drift / 3437.7467707849396
            calvelia = Math.Acos(Math.Cos(distanceArc) * Math.Cos(driftArc) + Math.Sin(distanceArc) * Math.Sin(driftArc) * Math.Cos(gamma))

        Catch e As Exception
            Throw (e)
        End Try
        Return (calvelia) * 3437.7467707849396
    End Function

End Class

''' <summary>
''' Plain record of one calculation's inputs and result. Every instance gets a fresh Guid, because
''' the parameterized constructor chains to the parameterless one.
''' </summary>
Public Class clsCALVELIA
    Public ID As Guid
    Public startLat As Double
    Public startLon As Double
    Public endLat As Double
    Public endLon As Double
    Public CALVELIATime As Date
    Public TAS As Integer
    Public flightLevel As Integer
    ''' <summary>
    ''' Neither constructor sets this field; it stays 0 until a caller assigns it.
    ''' </summary>
    Public CALVELIA As Double
    Public Sub New()
        ID = System.Guid.NewGuid()
    End Sub
    ''' <summary>
    ''' Takes both latitudes before both longitudes, unlike Calculator's lat1, lon1, lat2, lon2
    ''' order; passing arguments in Calculator's order would silently store swapped coordinates.
    ''' </summary>
    Sub New(ByVal lat1 As Double, ByVal lat2 As Double, ByVal lon1 As Double, ByVal lon2 As Double, ByVal fl As Integer, ByVal time As Date, ByVal trueAirSpeed As Integer)
        Me.New()
        startLat = lat1
        startLon = lon1
        endLat = lat2
        endLon = lon2
        CALVELIATime = time
        TAS = trueAirSpeed
        flightLevel = fl
    End Sub
End Class
