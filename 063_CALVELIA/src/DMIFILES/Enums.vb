' Enumerations for forecast elements, flight levels, file coverages, grid areas and pressure
' levels.
Namespace DMIFILES
Public Enum Elements
    V_Wind
    U_Wind
    Temperature
    RelativeHumidity
    GP_Height
End Enum
Public Enum CustomElements
    WindDirection
    WindSpeed
    Temperature
    FL_Height
End Enum
''' <summary>
''' The digits after FL_ are parsed as level numbers, and FL_MAXWIND must stay last because the last
''' member is skipped.
''' </summary>
Public Enum FL
    FL_050
    FL_100
    FL_140
    FL_180
    FL_240
    FL_300
    FL_340
    FL_390
    FL_450
    FL_530
    FL_MAXWIND
End Enum
''' <summary>
''' Values are compared by order, so EUR &lt; NORTH &lt; GLOBE lets the lowest coverage be picked.
''' </summary>
Public Enum Coverage
    EUR
    NORTH
    GLOBE
End Enum
Public Enum GRID_Area
    Area_37
    Area_38
    Area_39
    Area_40
    Area_41
    Area_42
    Area_43
    Area_44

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
End Namespace
