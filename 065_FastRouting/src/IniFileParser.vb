''' <summary>
''' Tries the registered parsers in the order they were added and stops at the first one that
''' accepts the file, which leaves its typed result in the ByRef argument. InitializeParser
''' registers the normal, show-route and show-airway parsers in that order. AddParser initializes
''' each parser before storing it, so its key list and line dictionary exist before any parse. The
''' nested enum supplies the key names that lines are matched against. If no parser accepts the
''' file, result is left as passed in and False is returned.
''' </summary>
Public Class IniFileParser
    Private m_IniFileParsers As ICollection(Of IniFileParserBase)

    Public Enum IniFileKeys
        SHOWAIRWAY
        SHOWROUTE
        UNIQUEID
        ADEP
        DEST
        FLIGHTLEVEL
        STD
        ACFT
        ATCROUTE
        OUTPUTDIR
        ISEROPSFLIGHT
        EROPSAIRPORTLIST
        USER
        ACCOUNT
        PPSNAME
        ISPDPFLIGHT
        PDPPOINT
        PDPPOINTLAT
        PDPPOINTLON
        FLIGHTRULES
    End Enum

    Public Sub New()
        m_IniFileParsers = New List(Of IniFileParserBase)
    End Sub

    Public Sub InitializeParser()
        AddParser(New NormalIniFileParser)
        AddParser(New ShowRouteIniFileParser)
        AddParser(New ShowAirwayIniFileParser)
    End Sub

    Public Sub AddParser(Parser As IniFileParserBase)
        Parser.InitializeParser()
        m_IniFileParsers.Add(Parser)
    End Sub

    Public Function ParseIniFile(IniFilePath As String, ByRef result As IniFileBase) As Boolean
        For Each IniParser In m_IniFileParsers
            If IniParser.ParseIniFile(IniFilePath, result) Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
