''' <summary>
''' Holds SQL Server connection values; SettingsLegacyTypes numbers setting generations in hundreds,
''' with PPS2 aliasing PrePPS8 (100).
''' </summary>
Public Structure SQLServerConfig
    Dim SERVER As String
    Dim USER As String
    Dim PASSWORD As String
    Dim ConnectTimeout As Short
    Dim TrustedConnection As Boolean
End Structure

Public Enum SettingsLegacyTypes
    PrePPS8 = 100
    PPS8 = 200
    CP = 300
    PPS2 = PrePPS8
    PPS_Online_Gateway = 400
    SettingsCrew3_0 = 500
End Enum
