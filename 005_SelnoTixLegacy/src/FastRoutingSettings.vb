' Persists fast-routing options through SelnoTixSettings, holding no values in this class: every
' property read or write goes straight to the store under its own key. Callers get raw strings and
' must parse flags, distances and factors themselves. Only two getters fill in a default when the
' stored value is empty: UseWebAutoroute returns "TRUE" without saving it, while
' UseSIDSTARInATCRoute saves "FALSE" so later reads find a stored value. GetDBConnectInfo and
' SetDBConnectInfo take the key from the caller, skip the store on empty input, and rethrow any
' store failure as a new exception with a fixed message and the original as its inner exception.
Imports ASErrorhandling
''' <summary>
''' Each property maps to one fixed key in SelnoTixSettings and passes the string through unparsed.
''' Keys must stay exactly as written, since stored values are found only by them.
''' </summary>
Public Class FastRoutingSettings

    ''' <summary>
    ''' No default is applied here or in the other plain properties. Whatever the store returns,
    ''' including an empty string, reaches the caller unchanged.
    ''' </summary>
    Public Shared Property CreateInitDep() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_CREATEINITDEP")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_CREATEINITDEP", value)
        End Set
    End Property

    Public Shared Property LoadTACANRoutes() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_LOADTACANROUTES")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_LOADTACANROUTES", value)
        End Set
    End Property

    Public Shared Property DrawFIR() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_DRAWFIR")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_DRAWFIR", value)
        End Set
    End Property

    Public Shared Property DrawGridMora() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_DRAWGRIDMORA")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_DRAWGRIDMORA", value)
        End Set
    End Property

    Public Shared Property DrawAWYLabels() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_DRAWAWYLABELS")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_DRAWAWYLABELS", value)
        End Set
    End Property

    ''' <summary>
    ''' The stored key is shortened to SHOWWAYPINFO and does not match the property name, so search
    ''' by key, not by property, when tracing stored data.
    ''' </summary>
    Public Shared Property ShowWaypointInfo() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_SHOWWAYPINFO")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_SHOWWAYPINFO", value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike most keys in this class, this one and WindowState use mixed case. Keep the casing
    ''' exactly as written.
    ''' </summary>
    Public Shared Property WindowPosition() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FastRouting_WindowPos")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FastRouting_WindowPos", value)
        End Set
    End Property

    Public Shared Property WindowState() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FastRouting_WindowState")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FastRouting_WindowState", value)
        End Set
    End Property

    Public Shared Property ColorScheme() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_COLORSCHEME")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_COLORSCHEME", value)
        End Set
    End Property

    Public Shared Property DBSetting() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_DBSETTING")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_DBSETTING", value)
        End Set
    End Property

    ''' <summary>
    ''' ARRStopDistance and STARARRStopDistance use separate keys and neither falls back to the
    ''' other, so each must be set on its own.
    ''' </summary>
    Public Shared Property ARRStopDistance() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_ARRSTOPDIST")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_ARRSTOPDIST", value)
        End Set
    End Property

    Public Shared Property STARARRStopDistance() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_STARARRSTOPDIST")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_STARARRSTOPDIST", value)
        End Set
    End Property

    Public Shared Property DrawEROPS60Min() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_EROPS60MIN")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_EROPS60MIN", value)
        End Set
    End Property

    Public Shared Property DrawEROPS120Min() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_EROPS120MIN")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_EROPS120MIN", value)
        End Set
    End Property

    ''' <summary>
    ''' This key has no FASTROUTING_ prefix, unlike the other properties here.
    ''' </summary>
    Public Shared Property EUROCONTROLTestFPLURL() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("EUROCONTROL_TestFPLUrl")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("EUROCONTROL_TestFPLUrl", value)
        End Set
    End Property


    Public Shared Property UseNATTracks() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_USENATTRACKS")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_USENATTRACKS", value)
        End Set
    End Property

    Public Shared Property DistCalcMethod() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_DISTCALCMETHOD")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_DISTCALCMETHOD", value)
        End Set
    End Property

    Public Shared Property MapAreaBuffer() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_MAPAREABUFFER")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_MAPAREABUFFER", value)
        End Set
    End Property

    Public Shared Property MaxDepDestAwyDist() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_MAXDEPDESTAWYDIST")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_MAXDEPDESTAWYDIST", value)
        End Set
    End Property

    Public Shared Property CDR2Closed() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_CDR2CLOSED")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_CDR2CLOSED", value)
        End Set
    End Property

    Public Shared Property UseLowerAwyNearDest() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_USELOWERAWYNEARDEST")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_USELOWERAWYNEARDEST", value)
        End Set
    End Property

    Public Shared Property MaxRouteDistFactor() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_MAXROUTEDISTFACTOR")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_MAXROUTEDISTFACTOR", value)
        End Set
    End Property

    Public Shared Property MaxCourseDiff() As String
        Get
            Return SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_MAXCOURSEDIFF")
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_MAXCOURSEDIFF", value)
        End Set
    End Property

    ''' <summary>
    ''' An empty stored value reads as "TRUE" but is not written back. An unset key stays unset, and
    ''' saving "" through the setter makes it read "TRUE" again.
    ''' </summary>
    Public Shared Property UseWebAutoroute() As String
        Get
            Dim Value As String = ""
            Value = SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_USEWEBAUTOROUTE")
            ' The VB string "=" treats Nothing as equal to "", so a missing value from the store
            ' also becomes "TRUE". For example, stored "" gives "TRUE", while stored "FALSE" is
            ' returned as "FALSE".
            If Value = "" Then Value = "TRUE"
            Return Value
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_USEWEBAUTOROUTE", value)
        End Set
    End Property

    ''' <summary>
    ''' Reading this property can write to the store, so a getter call is not free of side effects.
    ''' </summary>
    Public Shared Property UseSIDSTARInATCRoute() As String
        Get
            Dim Value As String = ""
            Value = SelnoTixSettings.GetSelnoTixSetting("FASTROUTING_USESIDSTARINATC")
            ' On the first read of an unset key, "FALSE" is saved and returned. Later reads then
            ' see the stored "FALSE". If the setter stores "" again, the next read saves "FALSE"
            ' once more.
            If Value = "" Then
                Value = "FALSE"
                SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_USESIDSTARINATC", Value)
            End If
            Return Value
        End Get
        Set(value As String)
            SelnoTixSettings.SaveSelnoTixSetting("FASTROUTING_USESIDSTARINATC", value)
        End Set
    End Property

    ''' <summary>
    ''' Returns "" without touching the store when Setting is empty or Nothing. Otherwise it returns
    ''' whatever the store gives for that caller-chosen key.
    ''' </summary>
    Public Shared Function GetDBConnectInfo(ByVal Setting As String) As String

        Dim ConfigString As String = ""
        Try
            If Setting <> "" Then
                ConfigString = SelnoTixSettings.GetSelnoTixSetting(Setting)
            End If
            Return ConfigString
        Catch ex As Exception
            ' Every store failure surfaces as a plain Exception with this fixed message, so
            ' callers must inspect InnerException for the real cause.
            Throw New System.Exception("SELNOTIX - FastRoutingSettings", ex)
        End Try

    End Function

    ''' <summary>
    ''' Setting is not checked and is passed through even when empty. Only ConnectString guards the
    ''' write.
    ''' </summary>
    Public Shared Sub SetDBConnectInfo(ByVal Setting As String, ByVal ConnectString As String)

        Try
            ' An empty or Nothing connect string is silently ignored, so this method cannot clear
            ' a stored value. Use SaveSelnoTixSetting directly for that.
            If ConnectString <> "" Then
                SelnoTixSettings.SaveSelnoTixSetting(Setting, ConnectString)
            End If
        Catch ex As Exception
            Throw New System.Exception("SELNOTIX - FastRoutingSettings", ex)
        End Try

    End Sub

End Class
