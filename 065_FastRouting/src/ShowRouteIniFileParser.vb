''' <summary>
''' Accepts a readable file only if it has a SHOWROUTE line, and returns a ShowRouteIniFile. The
''' keys copied when present are SHOWAIRWAY, ADEP, DEST, FLIGHTLEVEL, STD, ATCROUTE and USER.
''' SHOWROUTE itself is not in that list, so the result holds no SHOWROUTE entry. For any other file
''' ParseResult is left untouched and False lets the next parser try. InitializeParser must run
''' first.
''' </summary>
Public Class ShowRouteIniFileParser
    Inherits IniFileParserBase

    Public Overrides Sub InitializeParser()
        MyBase.InitializeParser()
        AddKey(IniFileParser.IniFileKeys.SHOWAIRWAY)
        AddKey(IniFileParser.IniFileKeys.ADEP)
        AddKey(IniFileParser.IniFileKeys.DEST)
        AddKey(IniFileParser.IniFileKeys.FLIGHTLEVEL)
        AddKey(IniFileParser.IniFileKeys.STD)
        AddKey(IniFileParser.IniFileKeys.ATCROUTE)
        AddKey(IniFileParser.IniFileKeys.USER)
    End Sub

    Public Overrides Function ParseIniFile(IniFilePath As String, ByRef ParseResult As IniFileBase) As Boolean
        If Me.ReadIniFileContent(IniFilePath) = False Then
            Return False
        End If
        Me.ParseIniFileLines()
        If Me.IniFileLines.ContainsKey(IniFileParser.IniFileKeys.SHOWROUTE.ToString) Then
            ParseResult = New ShowRouteIniFile
            For Each IniKey In Me.IniFileKeys
                If Me.IniFileLines.ContainsKey(IniKey.ToString) Then
                    ParseResult.AddContent(IniKey.ToString, Me.IniFileLines.Item(IniKey.ToString))
                End If
            Next
            Return True
        End If
        Return False
    End Function
End Class
