Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces

Namespace FastroutingData
    ''' <summary>
    ''' How airways are drawn: at other levels than the flight's, in all directions, and per
    ''' navigation data set the airways whose level check is bypassed.
    ''' </summary>
    Public Class AWYData
        Private Shared s_Instances As New Dictionary(Of String, AWYData)

        Public Shared Property OtherLevels As Boolean
        Public Shared Property AirwayAllDirections As Boolean

        Public Property BypassAwyChkList As New List(Of String)

        Public Shared Function Instance(ByVal NAVDataSet As INAVDataSet) As AWYData
            Dim key As String = If(NAVDataSet Is Nothing, "", NAVDataSet.ConnectionString)
            SyncLock s_Instances
                If Not s_Instances.ContainsKey(key) Then s_Instances.Add(key, New AWYData)
                Return s_Instances(key)
            End SyncLock
        End Function
    End Class
End Namespace
