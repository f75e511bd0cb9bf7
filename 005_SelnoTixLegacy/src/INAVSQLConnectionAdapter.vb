''' <summary>
''' Contract returning a clsSQLConnection for a border data set, with an overload that also takes a
''' connection timeout.
''' </summary>
Public Interface INAVSQLConnectionAdapter
    Function GetBorderSQLConnection(ByVal BorderDataSet As SelnoTix.Domain.ASInterfaces.EntityInterfaces.IBorderDataSet) As clsSQLConnection
    Function GetBorderSQLConnection(ByVal BorderDataSet As SelnoTix.Domain.ASInterfaces.EntityInterfaces.IBorderDataSet, ByVal ConnectionTimeOut As Integer) As clsSQLConnection

End Interface
