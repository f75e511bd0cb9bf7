''' <summary>
''' Defines how the program will be loading its data.
''' </summary>
Public Enum StartupMode

    ''' <summary>
    ''' Load route data from database.
    ''' </summary>
    SQL

    ''' <summary>
    ''' Load route data from file.
    ''' </summary>
    PPSFile
End Enum
