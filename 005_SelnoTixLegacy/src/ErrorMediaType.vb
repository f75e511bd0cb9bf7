''' <summary>
''' Error output targets, including combined choices, implicitly numbered 0 to 6.
''' </summary>
Public Enum ErrorMediaType
    ScreenOnly
    Log
    Mail
    SMS
    LogAndMail
    LogAndSMS
    LogMailSMS

End Enum
