' Enumerations for grid elements, pressure levels, the eight grid areas and the two hemispheres.
Namespace GRIDSYSTEM
Public Enum Elements
    V_Wind
    U_Wind
    Temperature
    RelativeHumidity
    GP_Height
End Enum
Public Enum Level_Name
    Mb_850
    Mb_700
    Mb_600
    Mb_500
    Mb_400
    Mb_300
    Mb_250
    Mb_200
    Mb_150
    Mb_100
    Tropopause
    MaxWind
End Enum
''' <summary>
''' Areas are looped by integer value 0 to 7, and characters 5 to 6 of the first name give the first
''' area number, 37.
''' </summary>
Public Enum GRID_AreaNumber As Integer
    Area_37
    Area_38
    Area_39
    Area_40
    Area_41
    Area_42
    Area_43
    Area_44

End Enum
Public Enum Hemisphere
    North
    South
End Enum
End Namespace
