Namespace SELNOTIX

Public Enum DataBases
    wx
    sms
    selnotix
    crewbriefing
    files
    hotline
    ftplog
    fax

End Enum
''' <summary>
''' Combinations are separate members numbered 0-6, not bit flags, so they cannot be joined with Or.
''' </summary>
Public Enum ErrorMediaType
    ScreenOnly ' Display an error message on screen but dont log it
    Log ' Display an error message on screen and log it
    Mail ' send an email to selected recipients
    SMS '  send an sms to selected recipients
    LogAndMail ' send an email to selected recipients and log it
    LogAndSMS '  send an sms to selected recipients and log it
    LogMailSMS
    localOnly
    mailOnly
    smsOnly
    taskBarOnly
    both_SmsMail
    both_LocalOnSMS
    both_LocalOnMail
End Enum

End Namespace
