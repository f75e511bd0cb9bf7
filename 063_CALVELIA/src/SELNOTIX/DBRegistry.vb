#Region " Class information "
' -------------------------------------------------------------------------------
' 
' Creation date : 03-03-2003 15:01
' 
' -------------------------------------------------------------------------------
#End Region

#Region " Imports "
#End Region

Namespace SELNOTIX
Public Class DBRegistry

    ''' <summary>
    ''' Inserts or updates one setting. It looks for a row matching AppName, Section and Key, adds
    ''' one with those three values if none exists, then writes Setting. Doubling apostrophes keeps
    ''' each value inside its SQL literal. The keyset cursor with optimistic locking makes the
    ''' recordset updatable, which AddNew and Update need.
    ''' </summary>
    Public Shared Sub DBSaveSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Setting As String)
        Dim cn As ADODB.Connection = DataBase.ADODBSqlConnection(DataBases.selnotix)
        Dim rs As New ADODB.Recordset

        Try
            rs.Open("SELECT * FROM SELNOTIXSetting WHERE AppName='" & Replace(AppName, "'", "''") & "' AND Section='" & Replace(Section, "'", "''") & "' AND [Key]='" & Replace(Key, "'", "''") & "'", cn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF = True Then
                rs.AddNew()
                rs.Fields("AppName").Value = AppName
                rs.Fields("Section").Value = Section
                rs.Fields("Key").Value = Key
            End If
            rs.Fields("Setting").Value = Setting
            ' If several rows match, only the first one is changed.
            rs.Update()
        Catch ex As Exception
            Throw ex

        Finally
            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            ' Luk databaseforbindelse
            cn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Opens a read-only recordset with the default cursor. It returns DefaultSetting when no row
    ''' matches, otherwise the Setting field of the first match.
    ''' </summary>
    Public Shared Function DBGetSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal DefaultSetting As String) As String
        Dim cn As ADODB.Connection = DataBase.ADODBSqlConnection(DataBases.selnotix)
        Dim rs As New ADODB.Recordset

        Try
            rs.Open("SELECT * FROM SELNOTIXSetting WHERE AppName='" & Replace(AppName, "'", "''") & "' AND Section='" & Replace(Section, "'", "''") & "' AND [Key]='" & Replace(Key, "'", "''") & "'", cn)
            If rs.EOF = True Then
                Return DefaultSetting
            Else
                Return rs.Fields("Setting").Value
            End If

        Catch ex As Exception
            Throw ex

        Finally
            ' The Finally runs after the Return value has been read, so closing the recordset here
            ' does not lose it.
            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            ' Luk databaseforbindelse
            cn.Close()
        End Try

    End Function

End Class
End Namespace
