''' <summary>
''' Accepts any readable file that has neither a SHOWAIRWAY nor a SHOWROUTE line, which leaves those
''' files to the other parsers. InitializeParser must run first so the base dictionary exists and
''' the accepted key list is registered. ParseIniFile loads and splits the file, then copies into a
''' new NormalIniFile only the registered keys that appear; SHOWAIRWAY and SHOWROUTE are never among
''' them. A file with no recognised keys still succeeds and gives an empty result. ParseResult is
''' replaced only when the method returns True.
''' </summary>
Public Class NormalIniFileParser
    Inherits IniFileParserBase

    Public Overrides Sub InitializeParser()
        MyBase.InitializeParser()
        AddKey(IniFileParser.IniFileKeys.ACCOUNT)
        AddKey(IniFileParser.IniFileKeys.ACFT)
        AddKey(IniFileParser.IniFileKeys.ADEP)
        AddKey(IniFileParser.IniFileKeys.ATCROUTE)
        AddKey(IniFileParser.IniFileKeys.DEST)
        AddKey(IniFileParser.IniFileKeys.EROPSAIRPORTLIST)
        AddKey(IniFileParser.IniFileKeys.FLIGHTLEVEL)
        AddKey(IniFileParser.IniFileKeys.ISEROPSFLIGHT)
        AddKey(IniFileParser.IniFileKeys.OUTPUTDIR)
        AddKey(IniFileParser.IniFileKeys.PPSNAME)
        AddKey(IniFileParser.IniFileKeys.STD)
        AddKey(IniFileParser.IniFileKeys.UNIQUEID)
        AddKey(IniFileParser.IniFileKeys.USER)
        AddKey(IniFileParser.IniFileKeys.ISPDPFLIGHT)
        AddKey(IniFileParser.IniFileKeys.PDPPOINT)
        AddKey(IniFileParser.IniFileKeys.PDPPOINTLAT)
        AddKey(IniFileParser.IniFileKeys.PDPPOINTLON)
        AddKey(IniFileParser.IniFileKeys.FLIGHTRULES)
    End Sub

    Public Overrides Function ParseIniFile(IniFilePath As String, ByRef ParseResult As IniFileBase) As Boolean
        If Me.ReadIniFileContent(IniFilePath) = False Then
            Return False
        End If
        Me.ParseIniFileLines()
        If Me.IniFileLines.ContainsKey(IniFileParser.IniFileKeys.SHOWAIRWAY.ToString) Or Me.IniFileLines.ContainsKey(IniFileParser.IniFileKeys.SHOWROUTE.ToString) Then
            Return False
        End If
        ParseResult = New NormalIniFile
        For Each IniKey In Me.IniFileKeys
            If Me.IniFileLines.ContainsKey(IniKey.ToString) Then
                ParseResult.AddContent(IniKey.ToString, Me.IniFileLines.Item(IniKey.ToString))
            End If
        Next
        Return True
    End Function

End Class
