''' <summary>
''' Three limit settings with explicit values from zero to two.
''' </summary>
Public Enum AutorouteLimitSetting
    Normal = 0
    Quick = 1
    [Default] = 2
End Enum
