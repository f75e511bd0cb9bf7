Imports SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Domain.ASRoute

''' <summary>
''' Base for filing through the AMEXSY service. Every failure comes back as a Failure result with a
''' header and message; none is thrown to the caller.
''' </summary>
Public Class AMEXSYFlightUploaderBase
    Protected UploadFailedHeader As String = "Error filing via AMEXSY"
    Private Shared s_Log As ASLog = ASLogManager.Instance.GetLogger(GetType(AMEXSYFlightUploaderBase))
    Private Const EUROCONTROL_VALIDATION_ADDRESS As String = "EUCHZMFV"
    ''' <summary>
    ''' The current user that is logged in. 
    ''' </summary>
    ''' <remarks>
    ''' This need not be set, and is supported here for existing code.
    ''' </remarks>
    Protected m_CurrentUser As IUser = Nothing
    Public Property CurrentUser() As ASInterfaces.UserInterfaces.IUser
        Get
            Return m_CurrentUser
        End Get
        Set(ByVal Value As ASInterfaces.UserInterfaces.IUser)
            m_CurrentUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Order of choice: CurrentUser wins whenever it is set, even for a different account.
    ''' Otherwise the flight's user is kept if its account has the same name as acc, and a user for
    ''' acc is looked up only when the names differ. userFromFlight.CurrentAccount must not be
    ''' Nothing when CurrentUser is unset.
    ''' </summary>
    Protected Overridable Function GetCBUser(ByVal acc As IAccount, ByVal userFromFlight As IUser, ByVal notMasterUser As Boolean) As IUser
        'Implemented to get a new user since the CB engine could be using the master user. In this case, 
        'we want to make sure we use the first user for the account.
        Dim user As IUser = userFromFlight
        If CurrentUser IsNot Nothing Then
            'If the current user is set, it is used instead of the user of the flight.
            user = CurrentUser
        ElseIf Not acc.Name.Equals(userFromFlight.CurrentAccount.Name) Then
            user = SelnoTix.Legacy.MSettingsManager.Instance.GetUser(acc, notMasterUser)
        End If
        Return user
    End Function
    ''' <remarks>
    ''' This is the collection of addresses that will be used when uploading the AMEXSY FPL
    ''' </remarks>
    Public Shared Function CreateTestAdressCollection() As AFTNAddressesCollection
        Dim addresses As AFTNAddressesCollection = New AFTNAddressesCollection
        addresses.Add(New EAFTNAddress(EUROCONTROL_VALIDATION_ADDRESS))
        Return addresses
    End Function

    ''' <summary>
    '''  Uploads the FPL via the AMEXSY web service. 
    ''' </summary>
    ''' <param name="gufi">Global Unique Flight Identifier (GUFI) used for correlate the flight across organizations and tracking the flight</param>
    ''' <param name="FPL">FPL object that is validated and used to file the flight plan request</param>
    ''' <returns>Success-  AMESYUploadFlightResult containing result fields</returns>
    ''' <returns> Failure - AMESYUploadFlightResult containing failure message</returns>
    Protected Function UploadAMEXSYFlight(ByVal User As IUser, ByVal gufi As Guid, ByVal FPL As AMEXSYServiceReference.FPL) As AMEXSYUploadFlightResult
        Dim result As AMEXSYUploadFlightResult = New AMEXSYUploadFlightResult
        Try
            ' User checks run before any service call. The MASTERUSER test ignores case, so any
            ' user name containing it is refused.
            If User Is Nothing Then
                Dim errMsg As String = "Missing user"
                result.Result = CBUploadResult.Failure
                result.ResultHeader = "Error filing via AMEXSY"
                result.ResultMessage = errMsg
                result.ErrorDescription = errMsg
                Return result
            ElseIf (User.UserName.UserName.ToUpper.Contains("MASTERUSER")) Then
                Dim errMsg As String = "Using invalid user: " & User.UserName.UserName
                result.Result = CBUploadResult.Failure
                result.ResultHeader = "Error filing via AMEXSY"
                result.ResultMessage = errMsg
                result.ErrorDescription = errMsg
                Return result
            Else
                Dim errMsg As String = ""
                ' ValidateATCADDR strips invalid addresses from FPL.ATCAddr in place. A non-empty
                ' message is kept for the result and the upload goes on with the rest of the list.
                errMsg = ValidateATCADDR(FPL)
                If errMsg <> "" Then
                    result.ResultMessage = errMsg
                End If

                ' ATCAddr now holds only valid addresses, so this rejects an all-invalid or empty
                ' list. A Nothing FPL or ATCAddr throws here and ends up in the Catch below.
                If FPL.ATCAddr.Trim = "" Then
                    Dim errMsg1 As String = "No valid addresses entered"
                    result.Result = CBUploadResult.Failure
                    result.ResultHeader = "Error filing via AMEXSY"
                    result.ResultMessage = errMsg1
                    result.ErrorDescription = errMsg1
                    Return result
                End If

            End If

            ' Using disposes the service client on success, failure and exception alike.
            Using oAMEXSYService As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService
                '.UploadAndSendFPL will autofile the FPL if needed. We don't need to call SubmitFPL
                Dim UploadFPLResult As UploadFPLResult = oAMEXSYService.UploadAndSendFPL(User, gufi, FPL)

                If Not UploadFPLResult.Success Then
                    result.Result = CBUploadResult.Failure
                    ' Only service failures and exceptions use the overridable UploadFailedHeader;
                    ' the validation failures above use the fixed text.
                    result.ResultHeader = UploadFailedHeader
                    result.ResultMessage = "Error uploading FPL to AMEXSY"
                    result.ErrorDescription = UploadFPLResult.ErrorMessage
                    Return result
                Else
                    result.FPLId = UploadFPLResult.FPLId
                    result.Result = CBUploadResult.Success
                    result.ResultHeader = "Filed via AMEXSY"
                    result.ResultMessage = If(String.IsNullOrEmpty(result.ResultMessage), UploadFPLResult.FPLMessage, result.ResultMessage & " " & UploadFPLResult.FPLMessage)
                End If
            End Using

        Catch ex As Exception
            ' The full exception text, stack trace included, is returned as both message and
            ' description, and is logged.
            result.Result = CBUploadResult.Failure
            result.ResultHeader = UploadFailedHeader
            result.ResultMessage = ex.ToString
            result.ErrorDescription = ex.ToString
            s_Log.CriticalError("Exception during AMEXSY upload", ex)
            Return result
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Works ByRef on FPL: ATCAddr is rewritten to the upper-cased valid addresses only. Addresses
    ''' are split on spaces. A valid one has exactly 8 characters, all A-Z. Example: "abcdefgh
    ''' ABC12DEF" becomes "ABCDEFGH", and the message names ABC12DEF. Any exception is swallowed and
    ''' the message built so far is returned.
    ''' </summary>
    Private Function ValidateATCADDR(ByRef FPL As FPL) As String
        Dim validAddresses As New List(Of String)
        Dim invalidAddresses As New List(Of String)
        ' Matches one letter. Eight matches in an 8-character address means every character is a
        ' letter.
        Dim REGEX_Eight_LETTERS As String = "[A-Z]"
        Dim errMsg As String = ""

        Try
            If FPL IsNot Nothing AndAlso FPL.ATCAddr <> "" Then
                ' Only spaces separate addresses; commas or other separators stay inside a token
                ' and make it invalid.
                Dim ATCADDR As New List(Of String)(FPL.ATCAddr.ToUpper.Split(" ".ToCharArray, System.StringSplitOptions.RemoveEmptyEntries))
                For Each address As String In ATCADDR
                    If address.Trim.Length = 8 Then
                        If System.Text.RegularExpressions.Regex.Matches(address, REGEX_Eight_LETTERS).Count = 8 Then
                            validAddresses.Add(address)
                        Else
                            invalidAddresses.Add(address)
                        End If
                    Else
                        invalidAddresses.Add(address)
                    End If
                Next

                ' The cleaned list is written back before the message is built, even when every
                ' address was invalid.
                FPL.ATCAddr = String.Join(" ", validAddresses.ToArray)

                If invalidAddresses.Count > 0 Then
                    If invalidAddresses.Count = 1 Then
                        errMsg = String.Format("An invalid address {0} was found in the FPL currently being submitted. This address was removed prior to the submission of this FPL.", invalidAddresses(0))
                    Else
                        errMsg = String.Format("Some invalid addresses {0} were found in the FPL currently being submitted. These addresses were removed prior to the submission of this FPL.", String.Join(" ", invalidAddresses.ToArray))
                    End If
                End If
            End If
        Catch
        End Try

        Return errMsg
    End Function

End Class
