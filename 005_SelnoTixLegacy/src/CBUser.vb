' Represents one portal login read from the crewbriefing database. The constructor that takes a
' name trims and upper-cases it, then LoadCBLoginData fills the fields from the first row of
' as_CBUser_GetData, reading columns by the ordinals in CBUserFields. Public property setters
' throw, so apart from the constructor the fields change only through the protected Set methods
' and the Secure setter. Validate checks a typed password against the loaded record. Link builds a
' start URL from GetCode and a directory that falls back from user to company to a database
' default.
Imports System.Text
Imports System.Data.SqlClient

'Remarks
'   Change history:
'       1054
'           add SearchRights
'       1067
'           add WriteMsgRights
<Serializable()> _
Public Class CBUser
  ''' <summary>
  ''' Column ordinals of the as_CBUser_GetData result, running from PPSName at 0 to WriteMsgRights
  ''' at 14. The order must match the procedure's columns: inserting a member shifts every later
  ''' ordinal, so GetString or GetBoolean would read the wrong column.
  ''' </summary>
  Private Enum CBUserFields
    PPSName = 0
    AdminRights
    CompanySettingsAdminRights
    ForcedSecureLogin
    ActiveUserName
    Password
    FirstName
    LastName
    Remarks
    IndivUserVirtDirRedirection
    CompanyVirtDirRedirection
    CompanyThreeLetterICAOIdentifier
    CBAccountValidity
    SearchRights
    WriteMsgRights
  End Enum

  ''' <summary>
  ''' Result of Validate, which returns the first failing check in this order: password, active
  ''' flag, account closure, then expiry.
  ''' </summary>
  Public Enum UserStatus
    VALID
    USER_PASSWORD_INVALID
    USER_ACCOUNT_INACTIVE
    COMPANY_ACCOUNT_TIMEOUT
    COMPANY_ACCOUNT_CLOSED
  End Enum

  ''' <summary>
  ''' An empty redirect field means "not set" to the fallback chain in RedirectVirtDirForUser.
  ''' _sWebProtocol is kept in step with _boSecure by the Secure setter.
  ''' </summary>
  Dim _boWindows As Boolean = True, _sUserName As String = "", _sPassword As String = "", _sPPSName As String = "", _boSecure As Boolean = False, _sWebProtocol As String = "http", _boAdminRights As Boolean = False, _boActiveUser As Boolean = False, _sValidTo As String = "", _sThreeLetterICAOCode As String = "", _sRedirectVirtDirForCompany As String = "", _sRedirectVirtDirForUser As String = "", _boCompanySettingsAdminRights As Boolean = False, _sUserFirstName As String = "", _sUserLastName As String = "", _sUserRemarks As String = "", _boSearchRights As Boolean = False, _boWriteMsgRights As Boolean = False

  ''' <summary>
  ''' Leaves every default in place, so UserName is empty and Validate returns USER_PASSWORD_INVALID
  ''' until the protected setters fill the fields.
  ''' </summary>
  Public Sub New()

  End Sub

  Public Sub New(ByVal sUserName As String)
    ' Later database calls see the trimmed, upper-cased name. By default a name with no record
    ' makes the load throw, so the constructor fails.
    _sUserName = Trim(UCase(sUserName))
    LoadCBLoginData(_sUserName)
  End Sub

  'Remarks
  '   Changed the behaviour of Secure as it occured that SSL Pages must operate on http pages (happens if you use ssl acceleration - which should be done)
  Public Overridable Property Secure() As Boolean
    Get
      Return _boSecure
    End Get
    Set(ByVal Value As Boolean)
      ' True gives https and False gives http. LoadCBLoginData assigns through this property so
      ' the protocol follows the ForcedSecureLogin column.
      _boSecure = Value
      If _boSecure Then
        _sWebProtocol = "https"
      Else
        _sWebProtocol = "http"
      End If
    End Set
  End Property

  ''' <summary>
  ''' As with the other properties here, the setter throws. The value changes only in the
  ''' constructor or through the protected SetUserName.
  ''' </summary>
  Public Overridable Property UserName() As String
    Get
      Return _sUserName
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property ActiveUser() As Boolean
    Get
      Return _boActiveUser
    End Get
    Set(ByVal Value As Boolean)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property UserAdminRights() As Boolean
    Get
      Return _boAdminRights
    End Get
    Set(ByVal Value As Boolean)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property CompanySettingsAdminRights() As Boolean
    Get
      Return _boCompanySettingsAdminRights
    End Get
    Set(ByVal Value As Boolean)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property ValidTo() As String
    Get
      Return _sValidTo
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property UserFirstName() As String
    Get
      Return _sUserFirstName
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property UserLastName() As String
    Get
      Return _sUserLastName
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property UserRemarks() As String
    Get
      Return _sUserRemarks
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property Password() As String
    Get
      Return _sPassword
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property WebProtocol() As String
    Get
      Return _sWebProtocol
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property PPSName() As String
    Get
      Return _sPPSName
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property ThreeLetterICAOCode() As String
    Get
      Return _sThreeLetterICAOCode
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  'Remark
  '   Added bool parameter boLocalDev to enable easier Dev work
  Public Property Link( _
Optional ByVal sFirstPartOfURL As String = "://www.portal.example/", _
Optional ByVal boLocalDev As Boolean = False, _
Optional ByVal boSSLPage As Boolean = False _
) As String
    Get
      ' The scheme is chosen the same way for the address and for the Protocol query value.
      ' boLocalDev forces http; otherwise boSSLPage forces https; otherwise WebProtocol is used.
      ' For example, Secure True with default arguments gives https in both places.
      Dim sb As New StringBuilder
      With sb
        If boSSLPage = False Then
          If boLocalDev = False Then
            .Append(WebProtocol)
          Else
            .Append("http")
          End If
        Else
          If boLocalDev = False Then
            .Append("https")
          Else
            .Append("http")
          End If
        End If
        ' The text is appended straight after the scheme, so it must begin with :// and end with a
        ' slash, because the directory or page name follows immediately.
        .Append(sFirstPartOfURL)
        ' In local development no directory is inserted, so the page sits at the root of
        ' sFirstPartOfURL.
        If boLocalDev = False Then
          .Append(RedirectVirtDirForUser)
        End If
        .Append("MissionsList.aspx?UserName=")
        .Append(UserName)
        .Append("&Code=")
        ' Each read of Link runs a database query for the code, and possibly another for the
        ' default directory, so read it once and keep the string.
        .Append(GetCode(UserName, Password))
        .Append("&Protocol=")
        If boSSLPage = False Then
          If boLocalDev = False Then
            .Append(WebProtocol)
          Else
            .Append("http")
          End If
        Else
          If boLocalDev = False Then
            .Append("https")
          Else
            .Append("http")
          End If
        End If
      End With
      Return sb.ToString()
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property RedirectVirtDirForUser() As String
    Get
      ' An empty user directory defers to the company directory, which in turn defers to the
      ' database default.
      If _sRedirectVirtDirForUser = "" Then
        Return RedirectVirtDirForCompany
      Else
        Return _sRedirectVirtDirForUser
      End If
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property RedirectVirtDirForCompany() As String
    Get
      If _sRedirectVirtDirForCompany = "" Then
        Return RedirectDirDefault
      Else
        Return _sRedirectVirtDirForCompany
      End If
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Property RedirectDirDefault() As String
    Get
      ' Not cached: every read runs a query for the current UserName.
      Return GetRedirectDirDefault()
    End Get
    Set(ByVal Value As String)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property SearchRights() As Boolean
    Get
      Return _boSearchRights
    End Get
    Set(ByVal Value As Boolean)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Overridable Property WriteMsgRights() As Boolean
    Get
      Return _boWriteMsgRights
    End Get
    Set(ByVal Value As Boolean)
      Throw New Exception("Property cannot be set")
    End Set
  End Property

  Public Function Validate(ByVal sPassword As String) As UserStatus

    ' For a String, comparing with Nothing is also True when the string is empty, so a user that
    ' was never loaded stops here.
    If UserName = Nothing Then
      Return UserStatus.USER_PASSWORD_INVALID
    End If
    ' The comparison ignores case, so abc matches ABC.
    If UCase(sPassword) <> UCase(Password) Then
      Return UserStatus.USER_PASSWORD_INVALID
    ElseIf ActiveUser = False Then
      Return UserStatus.USER_ACCOUNT_INACTIVE
    ElseIf ValidTo = "999999999999" Then
      Return UserStatus.VALID
    ElseIf ValidTo = "000000000000" Then
      Return UserStatus.COMPANY_ACCOUNT_CLOSED
    ElseIf Format(Now(), "yyyyMMddHHmm").ToString > ValidTo Then
      Return UserStatus.COMPANY_ACCOUNT_TIMEOUT
    Else
      Return UserStatus.VALID
    End If

  End Function

  ''' <summary>
  ''' Returns the single value of the GetCode procedure as text. Any exception, including a failed
  ''' connection, returns a fixed error text instead of propagating.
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

  ''' <summary>
  ''' The Set methods are the writers LoadCBLoginData uses. Because they are Overridable, a subclass
  ''' can intercept how each loaded value is stored.
  ''' </summary>
  Protected Overridable Sub SetUserName(ByVal sUserName As String)
    _sUserName = sUserName
  End Sub

  Protected Overridable Sub SetPPSName(ByVal sPPSName As String)
    _sPPSName = sPPSName
  End Sub

  Protected Overridable Sub SetAdminRights(ByVal boAdminRights As Boolean)
    _boAdminRights = boAdminRights
  End Sub

  Protected Overridable Sub SetCompanySettingsAdminRights(ByVal boCompanySettingsAdminRights As Boolean)
    _boCompanySettingsAdminRights = boCompanySettingsAdminRights
  End Sub

  Protected Overridable Sub SetActiveUser(ByVal boActiveUser As Boolean)
    _boActiveUser = boActiveUser
  End Sub

  Protected Overridable Sub SetPassword(ByVal sPassword As String)
    _sPassword = sPassword
  End Sub

  Protected Overridable Sub SetUserFirstName(ByVal sUserFirstName As String)
    _sUserFirstName = sUserFirstName
  End Sub

  Protected Overridable Sub SetUserLastName(ByVal sUserLastName As String)
    _sUserLastName = sUserLastName
  End Sub

  Protected Overridable Sub SetUserRemarks(ByVal sUserRemarks As String)
    _sUserRemarks = sUserRemarks
  End Sub

  Protected Overridable Sub SetRedirectVirtDirForUser(ByVal sRedirectVirtDirForUser As String)
    _sRedirectVirtDirForUser = sRedirectVirtDirForUser
  End Sub

  Protected Overridable Sub SetRedirectVirtDirForCompany(ByVal sRedirectVirtDirForCompany As String)
    _sRedirectVirtDirForCompany = sRedirectVirtDirForCompany
  End Sub

  Protected Overridable Sub SetThreeLetterICAOCode(ByVal sThreeLetterICAOCode As String)
    _sThreeLetterICAOCode = sThreeLetterICAOCode
  End Sub

  Protected Overridable Sub SetValidTo(ByVal sValidTo As String)
    _sValidTo = sValidTo
  End Sub

  Protected Overridable Sub SetSearchRights(ByVal boSearchRights As Boolean)
    _boSearchRights = boSearchRights
  End Sub

  Protected Overridable Sub SetWriteMsgRights(ByVal boWriteMsgRights As Boolean)
    _boWriteMsgRights = boWriteMsgRights
  End Sub

  ''' <summary>
  ''' LoadCBLoginData calls this when no row is found. An override that does not throw lets the load
  ''' finish quietly with the fields unchanged.
  ''' </summary>
  Protected Overridable Sub ThrowInvalidationException(ByVal sUserName As String)
    Throw New Exception("Incorrect login or company record not found for user " & sUserName)
  End Sub

  ''' <summary>
  ''' Only the first row is read. Columns read with GetString or GetBoolean must not be NULL,
  ''' because SqlDataReader throws on NULL for those calls. The name is stored as passed, so a
  ''' direct call should use the upper-cased form.
  ''' </summary>
  Public Sub LoadCBLoginData(ByVal sUserName As String)

    Dim sSQLCmd As String = "as_CBUser_GetData"

    Using oConn As New SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
      Using oCmd As New SqlCommand
        With oCmd
          .CommandText = sSQLCmd
          .Connection = oConn
          .CommandType = CommandType.StoredProcedure
          With .Parameters
            .AddWithValue("@UserName", sUserName)
          End With
          oConn.Open()
          Using dr As SqlDataReader = .ExecuteReader
            With dr
              If .Read Then
                SetUserName(sUserName)
                SetPPSName(.GetString(CInt(CBUserFields.PPSName)))
                SetAdminRights(.GetBoolean(CInt(CBUserFields.AdminRights)))
                SetCompanySettingsAdminRights(.GetBoolean(CInt(CBUserFields.CompanySettingsAdminRights)))
                ' Assigned through the property rather than a Set method so that WebProtocol
                ' updates too.
                Secure = .GetBoolean(CInt(CBUserFields.ForcedSecureLogin))
                SetActiveUser(.GetBoolean(CInt(CBUserFields.ActiveUserName)))
                SetPassword(.GetString(CInt(CBUserFields.Password)))
                SetUserFirstName(.GetString(CInt(CBUserFields.FirstName)))
                SetUserLastName(.GetString(CInt(CBUserFields.LastName)))
                SetUserRemarks(.GetString(CInt(CBUserFields.Remarks)))
                SetRedirectVirtDirForUser(.GetString(CInt(CBUserFields.IndivUserVirtDirRedirection)))
                SetRedirectVirtDirForCompany(.GetString(CInt(CBUserFields.CompanyVirtDirRedirection)))
                SetThreeLetterICAOCode(.GetString(CInt(CBUserFields.CompanyThreeLetterICAOIdentifier)))
                SetValidTo(.GetString(CInt(CBUserFields.CBAccountValidity)))
                ' A NULL value grants the right, so only an explicit False withholds it;
                ' WriteMsgRights below follows the same rule.
                If Not IsDBNull(.GetValue(CInt(CBUserFields.SearchRights))) Then
                  SetSearchRights(.GetBoolean(CInt(CBUserFields.SearchRights)))
                Else
                  SetSearchRights(True)
                End If
                If Not IsDBNull(.GetValue(CInt(CBUserFields.WriteMsgRights))) Then
                  SetWriteMsgRights(.GetBoolean(CInt(CBUserFields.WriteMsgRights)))
                Else
                  SetWriteMsgRights(True)
                End If
              Else 'no record found
                ThrowInvalidationException(sUserName)
              End If
            End With
          End Using
        End With
      End Using
    End Using

  End Sub

  ''' <summary>
  ''' Looks up the default directory for the current UserName. Any failure returns a fixed error
  ''' text.
  ''' </summary>
  Private Function GetRedirectDirDefault() As String

    Dim sSQLCmd As String = "as_WebCBLogin_GetDefaultRedirectVirtDir", sDir As String = ""

    Using oConn As New SqlConnection(DataBase.SqlConnStr(DataBases.crewbriefing))
      Try
        Using oCmd As New SqlCommand
          oCmd.Connection = oConn
          oCmd.CommandType = CommandType.StoredProcedure
          oCmd.CommandText = sSQLCmd
          With oCmd.Parameters
            .AddWithValue("@UserName", UserName)
          End With
          oConn.Open()
          sDir = CStr(oCmd.ExecuteScalar)
        End Using
      Catch ex As Exception
        sDir = "* ERROR IN GetRedirectDirDefault Function *"
      End Try
    End Using

    Return sDir

  End Function

End Class
