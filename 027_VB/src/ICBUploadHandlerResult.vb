''' <summary>
''' Result types for upload handlers: an outcome enum, a notification severity enum, and an
''' interface carrying outcome, message, error text and a notify-on-success flag.
''' </summary>
Public Enum CBUploadResult
    Undetermined = 0
    Success
    Failure
End Enum

Public Enum CBFlightUploaderNotifySeverity
    None = 0
    Info = 1
    [Error] = 2
    Warning = 3
End Enum

Public Interface ICBUploadHandlerResult

    Property Result As CBUploadResult

    Property ResultMessage As String

    Property ErrorDescription As String

    Property ShouldNotifyOnSuccess As Boolean

End Interface
