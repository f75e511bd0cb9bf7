' Contract mapping a date to a border data set and raising DatabaseNotify with tooltip timeout,
' title, text and icon.
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces

Public Interface ISQLDatabaseAdapter

    Function GetBorderDataSetFromDate(ByVal DateValue As Date) As IBorderDataSet

    Event DatabaseNotify(ByVal Timeout As Integer, ByVal tipTitle As String, ByVal tipText As String, ByVal tipIcon As System.Windows.Forms.ToolTipIcon, ByVal ShowAsMessageBoxIfNotSilent As Boolean)

End Interface
