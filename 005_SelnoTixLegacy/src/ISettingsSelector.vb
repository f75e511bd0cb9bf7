''' <summary>
''' Contract for reporting which SettingsLegacyTypes value, such as PPS8 or CP, applies.
''' </summary>
Public Interface ISettingsSelector

    Function GetSettingsType() As SettingsLegacyTypes
End Interface
