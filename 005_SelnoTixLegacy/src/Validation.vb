' Static lookups against the crewbriefing database; each method opens its own connection and calls
' one stored procedure. WriteIDToDb saves a GUID, and ValidateURLRequest accepts a GUID string
' only if deleting it affects exactly one row. The two flight checks test whether flight records
' exist, and CheckCode and GetCode look up a user code. The methods differ in whether exceptions
' are caught or reach the caller.
Imports System.Data.SqlClient

'Remarks
'   Change history:
'       1073
'           add ValidateURLRequest()
Public Class Validation

  ''' <summary>
  ''' Returns True once the save procedure has run, and False on any exception, including a failed
  ''' connection.
  ''' </summary>
  Public Shared Function WriteIDToDb(ByRef gUniqueID As Guid, ByVal sUserName As String) As Boolean

    Try
      Dim sSQLCmd As String = "as_WebCB_SaveUserValidationID"

      Using oConn As New SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
        Using oCmd As New SqlCommand
          oCmd.CommandText = sSQLCmd
          oCmd.Connection = oConn
          oCmd.CommandType = CommandType.StoredProcedure

          With oCmd.Parameters
            .AddWithValue("@GUID", gUniqueID.ToString)
          End With

          oConn.Open()
          oCmd.ExecuteNonQuery()
          Return True
        End Using
      End Using

    Catch ex As Exception
      Return False
    End Try

  End Function

  'Remark
  '   Part of implementation of Crew Briefing Distribution mode
  Public Shared Function ValidateURLRequest(ByVal sGUID As String) As Boolean

    Dim boRetVal As Boolean = False

    ' Guid.ToString gives 36 characters (32 hex digits plus four hyphens), so any other length is
    ' rejected without a database call. Len of Nothing is 0, so Nothing is rejected as well.
    If Len(sGUID) <> 36 Then
      Return False
    End If
    Dim sSQLCmd As String = "as_WebCB_DeleteUserValidationID"
    Using oConn As New SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
      Using oCmd As New SqlCommand
        oCmd.CommandText = sSQLCmd
        oCmd.Connection = oConn
        oCmd.CommandType = CommandType.StoredProcedure
        With oCmd.Parameters
          .AddWithValue("@GUID", sGUID)
        End With
        oConn.Open()
        ' True only when exactly one row was affected. There is no Try here, so connection or
        ' procedure errors reach the caller.
        If oCmd.ExecuteNonQuery() = 1 Then
          boRetVal = True
        End If
      End Using
    End Using

    Return boRetVal

  End Function

  ''' <summary>
  ''' sIDInts is a hyphen-separated list such as 12-34-56. The result is True only if every listed
  ''' ID comes back from the procedure.
  ''' </summary>
  Public Shared Function FlightRecordsStillAliveCheck(ByVal sIDInts As String) As Boolean

    Dim boAlive As Boolean = False, sSQLCmd As String = "as_WebCB_FlightRecordsStillAliveCheck"

    Using oConn As New SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
      Using oCmd As New SqlCommand
        With oCmd
          .CommandText = sSQLCmd
          .Connection = oConn
          .CommandType = CommandType.StoredProcedure
          .Parameters.AddWithValue("@sIDInts", sIDInts)
          Dim ht As New Hashtable
          oConn.Open()
          Using dr As SqlDataReader = .ExecuteReader
            Try
              With dr
                Do While .Read 'get all flights in one go
                  ' Keys are the decimal text of each returned ID, so they match the split input.
                  ' Input 12-34 with rows 12 and 34 gives True, but 012 would not match 12. A
                  ' repeated ID makes Add throw, and the empty Catch then leaves the result False.
                  ht.Add(CStr(.GetInt32(0)), Nothing) 'result will be nothing in all cases
                Loop
              End With
              Dim boAllFound = True
              For Each sID As String In Split(sIDInts, "-")
                If Not ht.Contains(sID) Then
                  boAllFound = False
                  Exit For
                End If
              Next
              If boAllFound Then
                boAlive = True
              End If
            Catch ex As Exception

            End Try
          End Using
        End With
      End Using
    End Using

    Return boAlive

  End Function

  Public Shared Function PerformFlightRecordStillAliveCheck(ByVal iIDInt As Integer) As Boolean

    Dim boAlive As Boolean = False, sSQLCmd As String = "as_WebCB_FlightRecordStillAliveCheck"

    Using oConn As New SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
      Using oCmd As New SqlCommand
        With oCmd
          .CommandText = sSQLCmd
          .Connection = oConn
          .CommandType = CommandType.StoredProcedure
          'input parameters
          With .Parameters
            .AddWithValue("@ID", iIDInt)
          End With
          oConn.Open()
          ' True needs a scalar of 2 or more; 0 or 1 gives False, and a NULL result makes CInt
          ' throw to the caller.
          If CInt(.ExecuteScalar) > 1 Then
            boAlive = True
          Else
            boAlive = False
          End If
        End With
      End Using
    End Using

    Return boAlive

  End Function

  ''' <summary>
  ''' Any exception is swallowed, leaving the result as the empty string.
  ''' </summary>
  Public Shared Function CheckCode(ByVal sUserName As String, ByVal sCode As String) As String
    Dim sRetVal As String = "", sSQLCmd As String = "CheckCode"

    Using oConn As New SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
      Using oCmd As New SqlCommand
        Try
          With oCmd
            .CommandText = sSQLCmd
            .Connection = oConn
            .CommandType = CommandType.StoredProcedure
            Dim oPar1 As New SqlParameter("@UserName", SqlDbType.VarChar), oPar2 As New SqlParameter("@Code", SqlDbType.Char)
            oPar1.Direction = ParameterDirection.Input
            oPar2.Direction = ParameterDirection.Input
            oPar1.Value = sUserName
            oPar2.Value = sCode
            .Parameters.Add(oPar1)
            .Parameters.Add(oPar2)
            oConn.Open()
            sRetVal = CStr(.ExecuteScalar)
          End With
        Catch
        End Try
      End Using
    End Using

    Return sRetVal

  End Function

  ''' <summary>
  ''' Behaves like CBUser.GetCode: returns the procedure's scalar as text, or a fixed error text on
  ''' any exception.
  ''' </summary>
  Public Shared Function GetCode(ByVal sUserName As String, ByVal sPW As String) As String
    Dim sCode As String = "", sSQLCmd As String = "GetCode"

    Using oConn As New SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
      Using oCmd As New SqlCommand
        Try
          With oCmd
            .CommandText = sSQLCmd
            .Connection = oConn
            .CommandType = CommandType.StoredProcedure
            With .Parameters
              .AddWithValue("@UserName", sUserName)
              .AddWithValue("@Password", sPW)
            End With
            oConn.Open()
            sCode = CStr(.ExecuteScalar)
          End With
        Catch ex As Exception
          sCode = "* ERROR IN GetCode Function *"
        End Try
      End Using
    End Using

    Return sCode

  End Function

End Class
