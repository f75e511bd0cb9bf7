Public Structure SQLServerConfig
    Dim SERVER As String
    Dim USER As String
    Dim PASSWORD As String
    ''' <summary>
    ''' A Short holds at most 32767, so a larger timeout cannot be stored here.
    ''' </summary>
    Dim ConnectTimeout As Short
    Dim TrustedConnection As Boolean
End Structure

Public Enum SettingsLegacyTypes
    PrePPS8 = 100
    PPS8 = 200
    PPS_Online_Gateway = 300
    SettingsCrew3_0 = 400
End Enum
