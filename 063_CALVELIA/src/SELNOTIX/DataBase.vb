Imports System.Data.SqlClient
Imports System.Web
Imports System.IO

Namespace SELNOTIX
Public Class DataBase

#Region " Class information "
    ' -------------------------------------------------------------------------------
    ' 
    ' Creation date : Derived from class CConnection.
    ' 
    ' Description : Provides functions to retrieve database connections.
    ' 
    ' -------------------------------------------------------------------------------
#End Region

#Region " Vars "
    ' -------------------------------------------------------------------------------
    ' SQL Connection variable
    ' -------------------------------------------------------------------------------
    Private cn As SqlConnection
#End Region

#Region " Enums "
    Public Enum OutputType
        Http
        File
    End Enum
#End Region

#Region " Constructors "
    Public Sub New(ByVal DataBase As CALVELIA.SELNOTIX.DataBases)
        cn = SqlConnection(DataBase)
    End Sub
#End Region

#Region " Private methods "

#End Region

#Region " Public methods "
    ' -------------------------------------------------------------------------------
    ' Create instance method, use CommandText to retrieve recordset.
    ' Use GetNextRecord to read records from recordset
    ' -------------------------------------------------------------------------------
    Public Function GetSqlReader(ByVal CommandText As String) As SqlDataReader
        Dim cmd As New SqlCommand
        cmd.Connection = cn
        cmd.CommandText = CommandText
        Dim dr As SqlDataReader = cmd.ExecuteReader()
        Return dr
    End Function
    ' -------------------------------------------------------------------------------
    ' Close connection
    ' -------------------------------------------------------------------------------
    Public Sub Close()
        cn.Close()
    End Sub
#End Region

#Region " Shared methods "
    ' -------------------------------------------------------------------------------
    ' Create and return SQL connection
    ' -------------------------------------------------------------------------------
    Public Shared Function SqlConnection(ByVal DataBase As CALVELIA.SELNOTIX.DataBases) As SqlConnection

        Dim cn As New SqlConnection

        Select Case DataBase
            Case DataBases.selnotix
                cn.ConnectionString = "server=" & My.Settings.DataBaseServer & ";database=SELNOTIX;uid=" & My.Settings.DataBaseUser & ";pwd=" & My.Settings.DataBasePassword
            Case DataBases.crewbriefing
                cn.ConnectionString = "server=" & My.Settings.DataBaseServer & ";database=CREWBRIEFING;uid=" & My.Settings.DataBaseUser & ";pwd=" & My.Settings.DataBasePassword
            Case DataBases.files
                cn.ConnectionString = "server=" & My.Settings.DataBaseServer & ";database=FILES;uid=" & My.Settings.DataBaseUser & ";pwd=" & My.Settings.DataBasePassword
            Case DataBases.hotline
                cn.ConnectionString = "server=" & My.Settings.DataBaseServer & ";database=HOTLINE;uid=" & My.Settings.DataBaseUser & ";pwd=" & My.Settings.DataBasePassword
            Case DataBases.sms
                cn.ConnectionString = "server=" & My.Settings.DataBaseServer & ";database=SMS;uid=" & My.Settings.DataBaseUser & ";pwd=" & My.Settings.DataBasePassword
            Case DataBases.wx
                cn.ConnectionString = "server=" & My.Settings.DataBaseServer & ";database=WX;uid=" & My.Settings.DataBaseUser & ";pwd=" & My.Settings.DataBasePassword
            Case DataBases.ftplog
                cn.ConnectionString = "server=" & My.Settings.DataBaseServer & ";database=FTPLOG;uid=" & My.Settings.DataBaseUser & ";pwd=" & My.Settings.DataBasePassword
            Case DataBases.Fax
                cn.ConnectionString = "server=" & My.Settings.DataBaseServer & ";database=FAX;uid=" & My.Settings.FaxDataBaseUser & ";pwd=" & My.Settings.FaxDataBasePassword
        End Select

        cn.Open()

        Return cn

    End Function

    ' -------------------------------------------------------------------------------
    ' Create and return ADODB MSSQL connection
    ' -------------------------------------------------------------------------------
    Public Shared Function ADODBSqlConnection(ByVal DataBase As CALVELIA.SELNOTIX.DataBases) As ADODB.Connection
        Dim cn As ADODB.Connection
        cn = New ADODB.Connection
        ' Set provider to SQL server driver
        cn.Provider = "sqloledb"

        Select Case DataBase
            Case DataBases.selnotix
                cn.Properties("Data Source").Value = My.Settings.DataBaseServer
                cn.Properties("Initial Catalog").Value = "SELNOTIX"
            Case DataBases.crewbriefing
                cn.Properties("Data Source").Value = My.Settings.DataBaseServer
                cn.Properties("Initial Catalog").Value = "CREWBRIEFING"
            Case DataBases.files
                cn.Properties("Data Source").Value = My.Settings.DataBaseServer
                cn.Properties("Initial Catalog").Value = "FILES"
            Case DataBases.hotline
                cn.Properties("Data Source").Value = My.Settings.DataBaseServer
                cn.Properties("Initial Catalog").Value = "HOTLINE"
            Case DataBases.sms
                cn.Properties("Data Source").Value = My.Settings.DataBaseServer
                cn.Properties("Initial Catalog").Value = "SMS"
            Case DataBases.wx
                cn.Properties("Data Source").Value = My.Settings.DataBaseServer
                cn.Properties("Initial Catalog").Value = "WX"
            Case DataBases.ftplog
                cn.Properties("Data Source").Value = My.Settings.DataBaseServer
                cn.Properties("Initial Catalog").Value = "FTPLOG"
            Case DataBases.Fax
                cn.Properties("Data Source").Value = My.Settings.DataBaseServer
                cn.Properties("Initial Catalog").Value = "FAX"
        End Select

        If DataBase = DataBases.Fax Then
            cn.Properties("User ID").Value = My.Settings.FaxDataBaseUser
            cn.Properties("Password").Value = My.Settings.FaxDataBasePassword
        Else
            cn.Properties("User ID").Value = My.Settings.DataBaseUser
            cn.Properties("Password").Value = My.Settings.DataBasePassword
        End If

        cn.Open()
        Return cn
    End Function

    ' -------------------------------------------------------------------------------
    ' Output BLOB to browser or file. Work with Access databases as well
    ' -------------------------------------------------------------------------------
    Public Shared Sub OutputDbBLOB(ByVal eASDatabase As DataBases, ByVal sSQLTableName As String, ByVal sSQLBLOBFieldName As String, ByVal sSQLWhereClause As String, Optional ByVal eOutputTo As OutputType = OutputType.Http, Optional ByVal sDestFilePath As String = "", Optional ByVal sContentType As String = "Pdf", Optional ByVal iBUFFER_LENGTH As Integer = 32768)

        Dim cn As SqlConnection = SqlConnection(eASDatabase)
        Dim destStream As FileStream = Nothing
        Try

        ' Initialize command object.
        Dim sqlcmd As New SqlCommand
        sqlcmd.Connection = cn

        ' GUID for teksts returpointere
        Dim strQry1 As String
        strQry1 = "SELECT @Pointer=TEXTPTR(" & sSQLBLOBFieldName & "), @Length=DataLength(" & sSQLBLOBFieldName & ") FROM " & sSQLTableName & " " & sSQLWhereClause
        sqlcmd.CommandText = strQry1

        ' Opret OUTPUT paramtre
        'Pointer parameter
        Dim pntr As SqlParameter
        pntr = sqlcmd.Parameters.Add("@Pointer", SqlDbType.VarBinary, 100)
        pntr.Direction = ParameterDirection.Output

        ' Længde parameter
        Dim lngth As SqlParameter
        lngth = sqlcmd.Parameters.Add("@Length", SqlDbType.Int)
        lngth.Direction = ParameterDirection.Output

        ' Udfør commandoen til retugnering af pointer til teksten
        sqlcmd.ExecuteNonQuery()

        ' Hvis nul længde luk databaseforbindelsen, exit og return
        If pntr.Value Is DBNull.Value Then
            cn.Close()
            Return
        End If

        ' Initialize command objekt for returnering fra det store databasefelt
        Dim imageCommand As New SqlCommand
        imageCommand.Connection = cn

        ' Build READTEXT commandoen til at reetunere fra det store databasefelte

        Dim strQry2 As String
        strQry2 = "READTEXT " & sSQLTableName & "." & sSQLBLOBFieldName & " @Pointer @Offset @Size HOLDLOCK"
        imageCommand.CommandText = strQry2

        ' Tilføj imagecommand parametreren
        Dim imgPtr As SqlParameter
        imgPtr = imageCommand.Parameters.Add("@Pointer", SqlDbType.Binary, 16)
        Dim imgOffset As SqlParameter
        imgOffset = imageCommand.Parameters.Add("@Offset", SqlDbType.Int)
        Dim imgSize As SqlParameter
        imgSize = imageCommand.Parameters.Add("@Size", SqlDbType.Int)

        'Hvis det skal streames til en fil så opret fileStreamObjektet
        If eOutputTo = OutputType.File Then
            destStream = New FileStream(sDestFilePath, FileMode.Create, FileAccess.Write)
        End If

        Dim iOffset As Integer
        iOffset = 0
        imgOffset.Value = iOffset

        ' Opret byte array til at holde imagebinaerdata
        Dim outByte(iBUFFER_LENGTH - 1) As Byte

        ' Sæt response content type hvis der outputtes til browser
        If eOutputTo = OutputType.Http Then
            HttpContext.Current.Response.ContentType = "application/" & sContentType
        End If

        'While ikke EOF data skal loop gennem stream og gemmes enten til en fil eller som en og samme datastream til brugeren
        Do
            ' Sæt det løbende pointer til textobjektets lokation
            imgPtr.Value = pntr.Value
            ' Hvis der ikke er fuld buffer længde tilbage så setrest størrelse som size property
            If iOffset + iBUFFER_LENGTH >= lngth.Value Then
                imgSize.Value = lngth.Value - iOffset
            Else
                imgSize.Value = iBUFFER_LENGTH
            End If

            ' Execute the READTEXT command
            Dim reader As SqlDataReader
            reader = imageCommand.ExecuteReader(CommandBehavior.SingleResult)
            reader.Read()

            ' Hent buffer fra data store og gem i buffer
            reader.GetBytes(0, 0, outByte, 0, imgSize.Value)
            reader.Close()

            ' Write buffer to the output
            Select Case eOutputTo
                Case OutputType.Http
                    With HttpContext.Current
                        'Stream fra bufferet vha. response objektets outputstream property
                        .Response.OutputStream.Write(outByte, 0, imgSize.Value)
                        .Response.Flush()
                    End With
                Case OutputType.File
                    destStream.Write(outByte, 0, imgSize.Value)
            End Select

            ' Opdater offset i stream
            iOffset += imgSize.Value
            imgOffset.Value = iOffset

        Loop While iOffset < lngth.Value

        Finally
        'For filer som soletså luk stream
        If destStream IsNot Nothing Then destStream.Close()

        ' Luk databaseforbindelse
        cn.Close()
        End Try

    End Sub

#End Region

End Class
End Namespace
