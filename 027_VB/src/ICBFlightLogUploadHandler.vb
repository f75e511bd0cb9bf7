' Contract for upload handlers: DoWork turns an account and main-log data into an upload result.
Imports ASInterfaces.UserInterfaces

Public Interface ICBFlightLogUploadHandler

    Function DoWork(ByVal account As IAccount, ByVal mainlogData As CBUploadMainLogData) As ICBUploadHandlerResult

    Property IsCritical As Boolean

    Property CurrentUser As IUser

End Interface
