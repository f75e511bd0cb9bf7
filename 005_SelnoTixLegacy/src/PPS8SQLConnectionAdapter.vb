' Supplies SQL connections for border data sets. A lazily created MSQLConnectionManager holds a
' local adapter, which builds each connection from the connection string that MSettingsManager
' returns for the data set. PPS8SQLDatabaseAdapter picks the data set for a date through
' EApplicationAccessor, so SetApplicationInstance must already have run.
Imports SelnoTix.Domain
Imports SelnoTix.Domain.ASInterfaces

Public Class PPS8NAVLocalSQLConnectionAdapter
    Implements INAVSQLConnectionAdapter

    ''' <summary>
    ''' Gets a border sql connection for a border data set.
    ''' </summary>
    Public Function GetBorderSQLConnection(BorderDataSet As Domain.ASInterfaces.EntityInterfaces.IBorderDataSet) As clsSQLConnection Implements INAVSQLConnectionAdapter.GetBorderSQLConnection
        ' Passes timeout 0 on unchanged; clsSQLConnection decides what it means.
        Return Me.GetBorderSQLConnection(BorderDataSet, 0)
    End Function

    ''' <summary>
    '''Gets a border sql connection with a specified timeout for a border data set.
    ''' </summary>
    Public Function GetBorderSQLConnection(BorderDataSet As Domain.ASInterfaces.EntityInterfaces.IBorderDataSet, ConnectionTimeOut As Integer) As clsSQLConnection Implements INAVSQLConnectionAdapter.GetBorderSQLConnection
        ' A new connection object on each call; nothing is cached here.
        Return New clsSQLConnection(MSettingsManager.Instance().GetBorderConnectionString(BorderDataSet), ConnectionTimeOut)
    End Function
End Class


''' <summary>
''' An implementation of ISQLDatabaseAdapter for PPS.
''' </summary>
Public Class PPS8SQLDatabaseAdapter
    Implements ISQLDatabaseAdapter

    Public Event DatabaseNotify As ISQLDatabaseAdapter.DatabaseNotifyEventHandler Implements ISQLDatabaseAdapter.DatabaseNotify

    Public Function GetBorderDataSetFromDate(DateValue As DateTime) As Domain.ASInterfaces.EntityInterfaces.IBorderDataSet Implements ISQLDatabaseAdapter.GetBorderDataSetFromDate
        ' Asks the installed border data for the most recent valid data set for the date, passing
        ' False through as given.
        Return EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledBorderData().GetMostRecentValidBorderDataSet(DateValue, False)
    End Function
End Class


Public Class MSQLConnectionManager
    Private Sub New()
        ' The adapter is chosen once, at construction, and kept for the life of the single
        ' instance.
        m_Adapter = Me.GetSQLConnectionAdapter()
    End Sub

    Public Shared Function Instance() As MSQLConnectionManager
        ' Created on the first call, without locking.
        If m_Instance Is Nothing Then m_Instance = New MSQLConnectionManager()
        Return m_Instance
    End Function


    Private Function GetSQLConnectionAdapter() As INAVSQLConnectionAdapter
        Return New PPS8NAVLocalSQLConnectionAdapter
    End Function

    Public Function GetBorderSQLConnection(BorderDataSet As Domain.ASInterfaces.EntityInterfaces.IBorderDataSet) As clsSQLConnection
        Return m_Adapter.GetBorderSQLConnection(BorderDataSet)
    End Function

    Private Shared m_Instance As MSQLConnectionManager
    Dim m_Adapter As INAVSQLConnectionAdapter

End Class
