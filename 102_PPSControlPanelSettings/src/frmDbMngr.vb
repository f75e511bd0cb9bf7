' Lists SQL Server data and log files found in a temp directory, lists databases on a local named
' instance, and lets the user drop those databases or delete those files. RefreshLists is the
' common last step: ShowFiles scans the directory named in the text box, then TjekDatabaseServer
' checks that the Windows service for the instance is running before ShowDatabases queries it.
' Both text boxes are shared state: every connection string and service lookup reads the instance
' name box at call time, so an edit takes effect on the next action. File deletion stops the
' instance service, deletes, then starts it again and refreshes. Errors are shown in message boxes
' instead of being passed to the caller.
Imports SelnoTix.Legacy
Imports System.Data.SqlClient
Imports System.ServiceProcess
Public Class frmDbMngr

    ''' <summary>
    ''' Only the starting value of the instance name text box; after load, every method reads the
    ''' text box, not this field.
    ''' </summary>
    Dim PPSServerInstanceName As String = "PPSClient"

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' ShowFiles scans the directory in this text box, while ShowDatabases compares names
            ' against the settings value, so editing the box changes only the file list.
            txtPPSTempDir.Text = SelnoTix.Legacy.PPS2CBSettings.PPSTempDir
            txtPPSServerInstanceName.Text = PPSServerInstanceName
            RefreshLists()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Full paths are added in prefix order pn, pf, pc, each with its .mdf files before its .ldf
    ''' files. If the directory does not exist, GetFiles throws after the list was cleared, so the
    ''' list stays empty and a message box appears.
    ''' </summary>
    Private Sub ShowFiles()
        Try
            Dim MDFInfo As System.IO.FileInfo
            Dim LDFInfo As System.IO.FileInfo
            lstFiles.Items.Clear()
            Dim ppsTempDirinfo As New System.IO.DirectoryInfo(txtPPSTempDir.Text)
            For Each MDFInfo In ppsTempDirinfo.GetFiles("pn*.mdf")
                lstFiles.Items.Add(MDFInfo.FullName)
            Next
            For Each LDFInfo In ppsTempDirinfo.GetFiles("pn*.ldf")
                lstFiles.Items.Add(LDFInfo.FullName)
            Next
            For Each MDFInfo In ppsTempDirinfo.GetFiles("pf*.mdf")
                lstFiles.Items.Add(MDFInfo.FullName)
            Next
            For Each LDFInfo In ppsTempDirinfo.GetFiles("pf*.ldf")
                lstFiles.Items.Add(LDFInfo.FullName)
            Next
            For Each MDFInfo In ppsTempDirinfo.GetFiles("pc*.mdf")
                lstFiles.Items.Add(MDFInfo.FullName)
            Next
            For Each LDFInfo In ppsTempDirinfo.GetFiles("pc*.ldf")
                lstFiles.Items.Add(LDFInfo.FullName)
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub ShowDatabases()
        Try
            Dim SQLQuery As String
            Dim SQLReader As SqlDataReader
            lstDatabases.Items.Clear()
            Using SQLConn As New clsSQLConnection(GetConnectionString)
                SQLQuery = "SELECT Name FROM Sys.databases"
                SQLReader = SQLConn.ExecuteReader(SQLQuery, CommandBehavior.Default)
                While SQLReader.Read
                    ' A name such as "pn2011" is kept because it has at least six characters and
                    ' Substring(2, 4) gives "2011", which IsNumeric accepts; "pnab12" is skipped.
                    ' The length test runs first so Substring cannot throw on a short name like
                    ' "pn1".
                    If (SQLReader.GetString(0).ToLower.StartsWith("pn") Or SQLReader.GetString(0).ToLower.StartsWith("pc") Or SQLReader.GetString(0).ToLower.StartsWith("pf")) Then
                        If SQLReader.GetString(0).Length >= 6 AndAlso IsNumeric(SQLReader.GetString(0).Substring(2, 4)) Then
                            lstDatabases.Items.Add(SQLReader.GetString(0))
                        End If
                    ElseIf (SQLReader.GetString(0).ToLower.StartsWith(SelnoTix.Legacy.PPS2CBSettings.PPSTempDir.ToLower)) Then
                        If (SQLReader.GetString(0).ToLower.IndexOf("pn") >= 0 Or SQLReader.GetString(0).ToLower.IndexOf("pc") >= 0 Or SQLReader.GetString(0).ToLower.IndexOf("pf") >= 1) Then
                            lstDatabases.Items.Add(SQLReader.GetString(0))
                        End If
                    End If
                End While
                SQLReader.Close()
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' With the default name this yields "server=.\PPSClient;database=master;Integrated
    ''' Security=True": a named instance on the local machine with Windows authentication. The
    ''' connection goes to master, so it does not hold open any database that is about to be
    ''' dropped.
    ''' </summary>
    Public Function GetConnectionString() As String
        Try
            Dim ConnString As String = "server=" & ".\" & txtPPSServerInstanceName.Text & ";database=master;Integrated Security=True"
            Return ConnString
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function
    Private Sub txtPPSTempDir_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPPSTempDir.DoubleClick
        Try
            ' InputBox returns an empty string on Cancel, so Cancel and an empty entry both keep
            ' the current value. The lists are not refreshed here; the next refresh or action uses
            ' the new value.
            Dim NewPPSTempDirString As String = InputBox("Input PPS Temp Dir", "Change PPS Temp Dir")
            If NewPPSTempDirString = "" Then Exit Sub
            txtPPSTempDir.Text = NewPPSTempDirString
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub txtPPSServerInstanceName_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPPSServerInstanceName.DoubleClick
        Try
            Dim NewPPSInstanceNameString As String = InputBox("Input PPS Server Instance Name", "Change PPS Server Instance Name")
            If NewPPSInstanceNameString = "" Then Exit Sub
            txtPPSServerInstanceName.Text = NewPPSInstanceNameString
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub btnDeleteFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteFiles.Click
        Try
            DeleteDBFiles()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a service named "mssql$" plus the instance name is Running, compared
    ''' case-insensitively; for "PPSClient" it looks for "mssql$ppsclient". An exception while
    ''' reading services gives False.
    ''' </summary>
    Private Function TjekDatabaseServer() As Boolean
        Try
            Dim service As ServiceController
            Dim acservice() As ServiceController
            acservice = ServiceController.GetServices
            For Each service In acservice
                If service.ServiceName.ToLower = "mssql$" & txtPPSServerInstanceName.Text.ToLower AndAlso service.Status = ServiceControllerStatus.Running Then Return True
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Does nothing when the service is already stopped or not found. Otherwise it polls once a
    ''' second with no timeout, so the form is blocked until the service reports Stopped.
    ''' </summary>
    Private Sub StopDatabaseServer(ByVal InstanceName As String)
        Try
            Dim service As ServiceController
            Dim acservice() As ServiceController
            acservice = ServiceController.GetServices
            For Each service In acservice
                If service.ServiceName.ToLower = "mssql$" & LCase(InstanceName) AndAlso service.Status = ServiceControllerStatus.Running Then
                    service.Stop()
                    Do While Not (service.Status = ServiceControllerStatus.Stopped)
                        System.Threading.Thread.Sleep(1000)
                        service.Refresh()
                    Loop
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Acts only on a Stopped service, so an instance that is already running is left alone.
    ''' </summary>
    Private Sub StartDatabaseServer(ByVal InstanceName As String)
        Try
            Dim service As ServiceController
            Dim acservice() As ServiceController
            acservice = ServiceController.GetServices
            For Each service In acservice
                If service.ServiceName.ToLower = "mssql$" & LCase(InstanceName) AndAlso service.Status = ServiceControllerStatus.Stopped Then
                    service.Start()
                    ' Waits for Running in the same way, or until a failed start falls back to
                    ' Stopped, so the caller does not reconnect to a half-started instance.
                    Do While Not (service.Status = ServiceControllerStatus.Running)
                        System.Threading.Thread.Sleep(1000)
                        service.Refresh()
                        If service.Status = ServiceControllerStatus.Stopped Then Exit Do
                    Loop
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The instance is stopped before deleting so that files the server holds open can be removed,
    ''' then restarted and the lists reloaded. Paths come from the list as last shown, not from a
    ''' fresh scan.
    ''' </summary>
    Private Sub DeleteDBFiles()
        Try
            Dim DBFileName As String
            StopDatabaseServer(txtPPSServerInstanceName.Text)
            ' Each delete failure (missing or still locked file) is ignored so the rest of the
            ' files are still tried and the service is still restarted.
            For Each DBFileName In lstFiles.Items
                Try
                    System.IO.File.Delete(DBFileName)

                Catch
                End Try
            Next
            StartDatabaseServer(txtPPSServerInstanceName.Text)
            RefreshLists()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' For an .mdf path it first tries a drop, then stops the service, deletes the file and its
    ''' companion log, restarts and refreshes. For any other extension only that one file is
    ''' deleted.
    ''' </summary>
    Private Sub DeleteDBFile(ByVal Filename As String)
        Try
            If Filename.ToLower.EndsWith(".mdf") Then
                Try
                    DropDatabase(Filename, False)
                Catch
                End Try
            End If
            StopDatabaseServer(txtPPSServerInstanceName.Text)
            Try
                System.IO.File.Delete(Filename)
            Catch
            End Try
            If Filename.ToLower.EndsWith(".mdf") Then
                ' "C:\Tmp\PN2011.mdf" becomes "c:\tmp\pn2011" and then "c:\tmp\pn2011_log.ldf";
                ' lowercasing does not matter on the case-insensitive Windows file system.
                Filename = Filename.ToLower.Replace(".mdf", "")
                Filename = Filename & "_log.ldf"
                Try
                    System.IO.File.Delete(Filename)
                Catch
                End Try
            End If
            StartDatabaseServer(txtPPSServerInstanceName.Text)
            RefreshLists()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Try
            RefreshLists()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The file list is always reloaded. When the service is not running, ShowDatabases is skipped,
    ''' so lstDatabases keeps its previous contents and a warning is shown.
    ''' </summary>
    Private Sub RefreshLists()
        Try
            ShowFiles()

            If TjekDatabaseServer() Then
                ShowDatabases()
            Else
                MsgBox("The SQL server instance: " & txtPPSServerInstanceName.Text & " doesn't exist or is not running", MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnDropDatabases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDropDatabases.Click
        Try
            DropDatabases()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub DropDatabases()
        Try
            Dim Database As String
            ' Each drop is called without refreshing; the single refresh after the loop avoids
            ' clearing lstDatabases.Items while it is being enumerated.
            For Each Database In lstDatabases.Items
                DropDatabase(Database)

            Next
            RefreshLists()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub DropDatabase(ByVal DBName As String, ByVal Refresh As Boolean)
        Try
            Dim sqlquery As String
            ' Wraps the name as a delimited identifier and doubles any embedded double quote, so
            ' ab"c becomes "ab""c".
            Dim QuotedDBName As String = """" & Replace(DBName, """", """""") & """"
            Using SQLConn As New clsSQLConnection(GetConnectionString)
                ' Forces other sessions off and rolls back their open transactions, so the DROP is
                ' not refused because the database is in use. Each statement's failure is ignored
                ' on its own, so DROP is still tried if this step fails.
                sqlquery = "ALTER DATABASE " & QuotedDBName & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE"
                Try
                    SQLConn.ExecuteNonQuery(sqlquery)
                Catch
                End Try
                Try
                    SQLConn.ExecuteNonQuery("DROP DATABASE " & QuotedDBName)
                Catch
                End Try
            End Using

            ' Single drops from the context menu refresh here; batch drops pass False and refresh
            ' once at the end.
            If Refresh Then
                RefreshLists()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Overload that drops without refreshing, for use inside loops.
    ''' </summary>
    Private Sub DropDatabase(ByVal DBName As String)
        Try
            DropDatabase(DBName, False)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub DropAllDatabasesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropAllDatabasesToolStripMenuItem.Click
        Try
            DropDatabases()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub DeleteAllFilesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteAllFilesToolStripMenuItem.Click
        Try
            DeleteDBFiles()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub DeleteFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteFileToolStripMenuItem.Click
        Try
            Dim DatabaseName As String
            ' SelectedItems(0) throws when nothing is selected; the Catch below shows that as a
            ' message box.
            DatabaseName = CStr(lstFiles.SelectedItems(0))

            DeleteDBFile(DatabaseName)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub DropDatabaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropDatabaseToolStripMenuItem.Click
        Try
            Dim DatabaseName As String
            ' As with the file menu, no selection raises an exception that the Catch reports.
            DatabaseName = CStr(lstDatabases.SelectedItems(0))

            DropDatabase(DatabaseName, True)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
End Class
