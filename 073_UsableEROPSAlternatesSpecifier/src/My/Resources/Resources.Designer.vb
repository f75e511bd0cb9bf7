Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The project's resources (Resources.resx beside this file): the messages of the airport code check.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("UsableEROPSAlternatesSpecifier.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ADD_AIRPORT_INVALID_IATA_CODE_CHARS() As String
            Get
                Return ResourceManager.GetString("ADD_AIRPORT_INVALID_IATA_CODE_CHARS")
            End Get
        End Property

        Friend ReadOnly Property ADD_AIRPORT_INVALID_IATA_CODE_TITLE() As String
            Get
                Return ResourceManager.GetString("ADD_AIRPORT_INVALID_IATA_CODE_TITLE")
            End Get
        End Property

        Friend ReadOnly Property ADD_AIRPORT_INVALID_ICAO_CODE_CHARS() As String
            Get
                Return ResourceManager.GetString("ADD_AIRPORT_INVALID_ICAO_CODE_CHARS")
            End Get
        End Property

        Friend ReadOnly Property ADD_AIRPORT_INVALID_ICAO_CODE_TITLE() As String
            Get
                Return ResourceManager.GetString("ADD_AIRPORT_INVALID_ICAO_CODE_TITLE")
            End Get
        End Property

        Friend ReadOnly Property ADD_AIRPORT_INVALID_IATA_OR_ICAO_CODE_CHARS() As String
            Get
                Return ResourceManager.GetString("ADD_AIRPORT_INVALID_IATA_OR_ICAO_CODE_CHARS")
            End Get
        End Property

        Friend ReadOnly Property ADD_AIRPORT_INVALID_IATA_OR_ICAO_CODE_TITLE() As String
            Get
                Return ResourceManager.GetString("ADD_AIRPORT_INVALID_IATA_OR_ICAO_CODE_TITLE")
            End Get
        End Property
    End Module
End Namespace
