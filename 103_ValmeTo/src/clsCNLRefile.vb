''' <summary>
''' Holds the state of one CNL/refile operation for a given FPLId: the message texts, the sent and
''' acknowledgement times, error flags and the address lists. Setting CNLSent starts a timeout
''' window of pTimeOutInterval seconds. TimeOut reads that window, and ExtendTimeOut restarts it
''' from the current time. The three address checks test ATCAddr by plain substring search against
''' the test list and the ATC unit list. The last check first calls the unit check, then strips the
''' unit addresses to see whether anything else remains.
''' </summary>
Public Class clsCNLRefile
    Private pFPLId As Integer
    Private pCNLText As String
    Private pNewFPLText As String
    Private pCancelled As Boolean
    Private pCNLSent As DateTime
    Private pNewFPLFiled As Boolean
    Private pFPLSent As DateTime
    Private pAckReceived As DateTime
    Private pErrorOccured As Boolean
    Private pErrorText As String
    Private pATCAddr As String
    Private pTestAddressList As List(Of String)
    Private pATCUnitAddressList As List(Of String)
    Private pDelaySeconds As Integer = 0
    Private pNewEOBT As String = ""
    ''' <summary>
    ''' Set only by the CNLSent setter or ExtendTimeOut. Until one of them runs, it keeps the
    ''' DateTime default.
    ''' </summary>
    Private pTimeOutTime As DateTime
    ''' <summary>
    ''' The timeout length in seconds (180 = three minutes). It has no setter, so every instance
    ''' uses the same length.
    ''' </summary>
    Private pTimeOutInterval As Integer = 180
    Private pMaxMsgDate As DateTime
    Private pDayAdd As Integer = 0

    Public Property FPLId() As Integer
        Get
            Return pFPLId
        End Get
        Set(ByVal value As Integer)
            pFPLId = value
        End Set
    End Property
    Public Property CNLText() As String
        Get
            Return pCNLText
        End Get
        Set(ByVal value As String)
            pCNLText = value
        End Set
    End Property
    Public Property NewFPLText() As String
        Get
            Return pNewFPLText
        End Get
        Set(ByVal value As String)
            pNewFPLText = value
        End Set
    End Property
    Public Property Cancelled() As Boolean
        Get
            Return pCancelled
        End Get
        Set(ByVal value As Boolean)
            pCancelled = value
        End Set
    End Property
    Public Property CNLSent() As DateTime
        Get
            Return pCNLSent
        End Get
        Set(ByVal value As DateTime)
            pCNLSent = value
            ' Every assignment of CNLSent recomputes the deadline. For example, CNLSent 10:00:00
            ' gives a deadline of 10:03:00, and setting it again restarts the window.
            pTimeOutTime = pCNLSent.AddSeconds(pTimeOutInterval)
        End Set
    End Property
    Public Property NewFPLFiled() As Boolean
        Get
            Return pNewFPLFiled
        End Get
        Set(ByVal value As Boolean)
            pNewFPLFiled = value
        End Set
    End Property
    Public Property FPLSent() As DateTime
        Get
            Return pFPLSent
        End Get
        Set(ByVal value As DateTime)
            pFPLSent = value
        End Set
    End Property
    Public Property ErrorOccured() As Boolean
        Get
            Return pErrorOccured
        End Get
        Set(ByVal value As Boolean)
            pErrorOccured = value
        End Set
    End Property
    Public Property ErrorText() As String
        Get
            Return pErrorText
        End Get
        Set(ByVal value As String)
            pErrorText = value
        End Set
    End Property
    Public Property ATCAddr() As String
        Get
            Return pATCAddr
        End Get
        Set(ByVal value As String)
            pATCAddr = value
        End Set
    End Property
    Public Property TestAddressList() As List(Of String)
        Get
            Return pTestAddressList
        End Get
        Set(ByVal value As List(Of String))
            pTestAddressList = value
        End Set
    End Property
    Public Property ATCUnitAddressList() As List(Of String)
        Get
            Return pATCUnitAddressList
        End Get
        Set(ByVal value As List(Of String))
            pATCUnitAddressList = value
        End Set
    End Property
    Public Property DelaySeconds() As Integer
        Get
            Return pDelaySeconds
        End Get
        Set(ByVal value As Integer)
            pDelaySeconds = value
        End Set
    End Property
    Public Property NewEOBT() As String
        Get
            Return pNewEOBT
        End Get
        Set(ByVal value As String)
            pNewEOBT = value
        End Set
    End Property
    Public ReadOnly Property TimeOut() As Boolean
        Get
            ' A DateTime compared with Nothing is compared with its default value. An unset
            ' CNLSent therefore never reports a timeout, even after ExtendTimeOut has set a
            ' deadline.
            If pCNLSent = Nothing Then
                Return False
            Else
                ' The deadline is compared with local Now, so CNLSent must use the same clock. The
                ' comparison is strict, so at the exact deadline the result is still False.
                If pTimeOutTime < Now() Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
    End Property
    Public Property MaxMsgDate() As DateTime
        Get
            Return pMaxMsgDate
        End Get
        Set(ByVal value As DateTime)
            pMaxMsgDate = value
        End Set
    End Property
    Public Property DayAdd() As Integer
        Get
            Return pDayAdd
        End Get
        Set(ByVal value As Integer)
            pDayAdd = value
        End Set
    End Property
    Public Property AckReceived() As DateTime
        Get
            Return pAckReceived
        End Get
        Set(ByVal value As DateTime)
            pAckReceived = value
        End Set
    End Property

    Public Sub New()
        ' The unit list starts empty, while the test list stays Nothing until it is assigned. The
        ' address checks allow for both.
        pATCUnitAddressList = New List(Of String)
    End Sub
    Public Sub New(ByVal FPLId As Integer)
        ' Calling the parameterless constructor first makes the list initialization run before
        ' FPLId is stored.
        MyClass.New()
        Me.FPLId = FPLId
    End Sub

    Public Sub ExtendTimeOut()

        Try

            ' The new deadline is measured from the time of the call, not from CNLSent. A call at
            ' 10:02:30 gives a deadline of 10:05:30.
            pTimeOutTime = Now.AddSeconds(pTimeOutInterval)

        Catch ex As Exception

        End Try

    End Sub
    Public Function ATCAddrContainsTestAddress() As Boolean

        Try

            If pTestAddressList IsNot Nothing Then
                For Each item In pTestAddressList
                    ' An entry matches if it appears anywhere inside ATCAddr. If ATCAddr is
                    ' Nothing, the exception is caught, shown in a message box and False is
                    ' returned.
                    If ATCAddr.IndexOf(item) >= 0 Then Return True
                Next
            End If
            Return False

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try

    End Function
    Public Function ATCAddrContainsATCUnitAddresses() As Boolean

        Try

            If pATCUnitAddressList IsNot Nothing Then
                For Each strTmp As String In pATCUnitAddressList
                    If ATCAddr.IndexOf(strTmp) >= 0 Then Return True
                Next
            End If

            Return False

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function
    Public Function ATCAddrContainsBothATCUnitAddressesAndOthers() As Boolean

        Dim strTmp As String = ""

        Try

            ' Returning here means the removal below runs only when at least one unit address is
            ' present.
            If Not ATCAddrContainsATCUnitAddresses() Then Return False
            If pATCUnitAddressList IsNot Nothing Then
                strTmp = ATCAddr
                For Each ATCUnitAddr In pATCUnitAddressList
                    ' Replace removes every occurrence of each unit address. For example, ATCAddr
                    ' "AAA BBB" with list {"AAA"} leaves " BBB", which gives True. With list
                    ' {"AAA","BBB"}, only " " is left, which gives False.
                    If strTmp.IndexOf(ATCUnitAddr) >= 0 Then strTmp = strTmp.Replace(ATCUnitAddr, "")
                Next
            End If
            ' Only whitespace is ignored here. Any other leftover character counts as another
            ' address.
            If strTmp.Trim <> "" Then Return True
            Return False

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function
End Class
