''' <summary>Aircraft configuration types</summary>
Public Enum AcftConfType
    ''' <summary>General configuration data</summary>
    General

    ''' <summary>ATC settings</summary>
    ATC

    ''' <summary>Basic data</summary>
    Basic

    ''' <summary>User configurable</summary>
    User

    ''' <summary>Climb performance</summary>
    Climb

    ''' <summary>Cruise performance</summary>
    Cruise

    ''' <summary>Descent and holding performance</summary>
    DescentHolding

    ''' <summary>Takeoff data</summary>
    Takeoff

    ''' <summary>Landing data</summary>
    Landing

    ''' <summary>Etops and Erops performance</summary>
    EropsEtops
End Enum
