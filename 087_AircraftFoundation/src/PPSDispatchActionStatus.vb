''' <summary>
''' Progress of a dispatch action; None is zero, so an untouched status reads None.
''' </summary>
Public Enum PPSDispatchActionStatus
    None
    Running
    Succeeded
    Failed
End Enum
