Partial Friend Class clsSql
    ''' <summary>Databases that the statements name.</summary>
    Public Const DB_PULSAR As String = "PULSAR"
    Public Const DB_FPCLIENT As String = "FPCLIENT"
    ''' <summary>Last argument of the ReleaseSentIn procedure: exit after the update.</summary>
    Public Const OP_SP_EXIT As String = "1"
End Class
