''' <summary>
''' Holds shared helpers for the program's forms. They show fixed message boxes for a lost
''' connection, airport codes that could not be verified or were not recognized, and rejected
''' credentials. A thread-exception handler reports the error and exits. A factory builds the
''' airport DataTable with columns chosen by mode, and a check tests that a code is letters only.
''' The three credential checks each test one reply shape: a one-row table whose first cell holds
''' the marker text, a plain marker string, or the integer -99; they only show a message and leave
''' closing to the caller.
''' </summary>
Module Main
    Private ProductName As String = "PPS ETOPS Alternates Specifier"
    ''' <summary>
    ''' Built once at module initialization; ProductName is declared above, so it is already set.
    ''' {0} is a line break and {1} the product name.
    ''' </summary>
    Private c_sWSConnectionLostErrMsg As String = String.Format("Your connection to SKYLINE SYSTEMS via internet has been lost.{0}Please use 'OK' button to close the {1}.{0}You may wish to re-launch {1} and select offline mode.", vbNewLine, ProductName)

    Public Enum eAptCodeValidationResult
        NotValid = 0
        InvalidChar = 1
        InvalidLen = 2
        AptCodeNotFoundInDB = 3
        ValidAptCode = 4
    End Enum

    Public Sub MsgConnectionViaInternetLost()
        MessageBox.Show(c_sWSConnectionLostErrMsg, String.Format("Connection Via Internet Lost - {0}", ProductName), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Sub MsgWSValidationOfCodeForAptToAddFailed()
        MessageBox.Show("Could not verify code entered for airport to add, please try again.", "Error Validating Specified Airport Code", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Sub MsgWSUnrecognizedIATACode()
        MessageBox.Show("IATA code specified for airport to add was not recognized.", _
            "IATA Code Not Found", _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub MsgWSUnrecognizedICAOCode()
        MessageBox.Show("ICAO code specified for airport to add was not recognized.", _
            "ICAO Code Not Found", _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' The signature matches a ThreadExceptionEventHandler, so this can be attached to
    ''' Application.ThreadException; the message includes the full exception text.
    ''' </summary>
    Public Sub UnhandledEvents(ByVal sender As Object, _
    ByVal e As System.Threading.ThreadExceptionEventArgs)

        MessageBox.Show(String.Format("An error regrettably occurred.{0}" & _
                "Please report this error to SKYLINE SYSTEMS stating events leading to the error as well as any error details.{0}" & _
                "Error reports greatly help us eliminate problems.{0}{0}" & _
            "The {1} program will be closed. We apologize for the inconvenience.{0}{0}" & _
            "Error details:{0}{2}", vbNewLine, ProductName, e.Exception.ToString), _
            String.Format("Error in {0}", ProductName), _
        MessageBoxButtons.OK, MessageBoxIcon.Error)

        ' Runs only after the box is dismissed, so the program stops instead of continuing after
        ' the error.
        Application.Exit()
    End Sub

    Public Sub CheckForWSUserCredentialsRejectionInfo_DS(ByVal dsResultFromWS As DataSet)
        Dim iRows As Integer

        'First check if a response from the WS was returned at all...
        If dsResultFromWS Is Nothing = False AndAlso _
            dsResultFromWS.Tables(0) Is Nothing = False AndAlso _
            dsResultFromWS.Tables(0).Rows Is Nothing = False Then

            iRows = dsResultFromWS.Tables(0).Rows.Count
        End If

        'Next check if the WS returned the information that user credentials were rejected...
        If iRows = 1 Then
            ' The type test keeps a DBNull or numeric first cell from being compared with the
            ' marker text.
            If dsResultFromWS.Tables(0).Rows(0)(0).GetType Is System.Type.GetType("System.String") Then
                dsResultFromWS.Tables(0).Rows(0)(0).ToString()
                If dsResultFromWS.Tables(0).Rows(0)(0).ToString() = "[ Web service rejected user credentials ]" Then

                    MessageBox.Show(String.Format("User credentials were rejected.{0}Please use 'OK' button to close the {1}.", vbNewLine, ProductName), _
                        String.Format("Invalid User Credentials - {0}", ProductName), _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same marker as the DataSet check, compared exactly, so case and spacing must match;
    ''' Nothing is skipped.
    ''' </summary>
    Public Sub CheckForWSUserCredentialsRejectionInfo_Str(ByVal sResultFromWS As String)
        If sResultFromWS Is Nothing = False Then
            If sResultFromWS = "[ Web service rejected user credentials ]" Then
                MessageBox.Show(String.Format("User credentials were rejected.{0}Please use 'OK' button to close the {1}.", vbNewLine, ProductName), _
                    String.Format("Invalid User Credentials - {0}", ProductName), _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Public Sub CheckForWSUserCredentialsRejectionInfo_Int(ByVal iResultFromWS As Integer)
        If iResultFromWS = -99 Then
            MessageBox.Show(String.Format("User credentials were rejected.{0}Please use 'OK' button to close the {1}.", vbNewLine, ProductName), _
                String.Format("Invalid User Credentials - {0}", ProductName), _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Columns are added in the order Usable, IATA, ICAO, Name, AptHeading. For example, (True, ,
    ''' False) gives all five, while (True, , True) gives only Usable and ICAO.
    ''' </summary>
    Public Function CreateDataTable(Optional ByVal boAddUsableColumn As Boolean = False, _
                                    Optional ByVal boAddAptHeadingColumn As Boolean = False, _
                                    Optional ByVal boOffline As Boolean = False) As DataTable
        Dim dt As New DataTable
        Dim dc As DataColumn

        With dt
            If boAddUsableColumn Then
                dc = New DataColumn("Usable")
                dc.DataType = System.Type.GetType("System.Boolean")
                .Columns.Add(dc)
            End If

            If boOffline = False Then
                dc = New DataColumn("IATA")
                dc.DataType = System.Type.GetType("System.String")
                .Columns.Add(dc)
            End If

            dc = New DataColumn("ICAO")
            dc.DataType = System.Type.GetType("System.String")
            .Columns.Add(dc)

            If boOffline = False Then
                dc = New DataColumn("Name")
                dc.DataType = System.Type.GetType("System.String")
                .Columns.Add(dc)
            End If

            ' AptHeading depends on the Usable flag and online mode.
            If (boAddUsableColumn = True) And (boOffline = False) Then
                dc = New DataColumn("AptHeading")
                dc.DataType = System.Type.GetType("System.String")
                .Columns.Add(dc)
            End If

        End With

        Return dt
    End Function

    ''' <summary>
    ''' Returns True when every upper-cased character lies between A and Z, so "egll" passes and
    ''' "EG1L" fails at its third character. An empty or Nothing string gives Len 0, the loop never
    ''' runs, and the result is True.
    ''' </summary>
    Public Function CheckForInvalidAptCodeChars(ByVal sICAOorIATAAptCode As String) As Boolean
        Dim i As Integer
        Dim sChar As String

        For i = 1 To Len(sICAOorIATAAptCode)
            sChar = Mid(UCase(sICAOorIATAAptCode), i, 1)
            If sChar < "A" OrElse sChar > "Z" Then
                CheckForInvalidAptCodeChars = False
                Exit Function
            End If
        Next i
        CheckForInvalidAptCodeChars = True
    End Function

End Module
