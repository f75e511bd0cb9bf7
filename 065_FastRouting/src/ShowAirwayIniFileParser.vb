''' <summary>
''' Accepts a readable file only if it has a SHOWAIRWAY line, and returns a ShowAirwayIniFile
''' holding just the SHOWAIRWAY and USER values that are present. InitializeParser must run first.
''' For any other file ParseResult is left untouched and False is returned, so the next parser can
''' try.
''' </summary>
Public Class ShowAirwayIniFileParser
    Inherits IniFileParserBase

    Public Overrides Sub InitializeParser()
        MyBase.InitializeParser()
        AddKey(IniFileParser.IniFileKeys.SHOWAIRWAY)
        AddKey(IniFileParser.IniFileKeys.USER)
    End Sub

    Public Overrides Function ParseIniFile(IniFilePath As String, ByRef ParseResult As IniFileBase) As Boolean
        If Me.ReadIniFileContent(IniFilePath) = False Then
            Return False
        End If
        Me.ParseIniFileLines()
        If Me.IniFileLines.ContainsKey(IniFileParser.IniFileKeys.SHOWAIRWAY.ToString) Then
            ParseResult = New ShowAirwayIniFile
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
