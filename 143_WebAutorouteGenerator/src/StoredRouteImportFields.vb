''' <summary>
''' Defines the fields for a Stored Route following the Excel import layout.
''' </summary>
Public Enum StoredRouteImportFields
    ''' <summary>
    ''' Values run from 0 (Adep) to 18 (Dist) in order, so inserting or reordering shifts every
    ''' later field.
    ''' </summary>
    Adep 'v1.4.0
    Dest
    Route
    Flightlevel
    RouteName
    RouteType
    RouteVariant
    ValidFrom
    ValidTo
    Alt1
    Alt1FL
    Alt2
    Alt2FL
    Remarks
    MinFL
    MaxFL
    DOW
    DOLF 'Days Of Limited Flightlevels
    Dist
End Enum
