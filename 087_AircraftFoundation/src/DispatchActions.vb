''' <summary>
''' Dispatch steps for a flight log; one send variant also waits for acknowledgement.
''' </summary>
Public Enum DispatchActions
    PrintFlightLog
    SendToAMEXSY
    SendToAMEXSYAndWaitForAcknowledge
    UploadToCrewBriefing
End Enum
