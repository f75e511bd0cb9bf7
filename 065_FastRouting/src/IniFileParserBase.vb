' Loads a file into memory and turns lines of the form KEY;value into a dictionary keyed by the
' enum names from IniFileParser. A subclass calls InitializeParser first, then ReadIniFileContent
' to load the text and open the reader, then ParseIniFileLines, which pulls lines through ReadLine
' and GetIniFileLine. The string reader is the state shared between these steps, and Dispose
' releases it.
Option Strict On
Option Explicit On
Imports System.IO

Public MustInherit Class IniFileParserBase
    Implements IDisposable

    Protected IniFileContent As String
    ''' <summary>
    ''' Holds only the lines whose prefix matched an enum name; a key that appears twice makes
    ''' Dictionary.Add throw.
    ''' </summary>
    Protected IniFileLines As Dictionary(Of String, String)
    ''' <summary>
    ''' Lists the keys a subclass copies into its result, while matching in GetIniFileLine always
    ''' uses every enum name.
    ''' </summary>
    Protected IniFileKeys As List(Of IniFileParser.IniFileKeys)
    Private m_StringReader As StringReader

    Public Overridable Sub InitializeParser()
        IniFileLines = New Dictionary(Of String, String)()
    End Sub

    Protected Sub AddKey(Key As IniFileParser.IniFileKeys)
        If IniFileKeys Is Nothing Then
            IniFileKeys = New List(Of IniFileParser.IniFileKeys)()
        End If
        IniFileKeys.Add(Key)
    End Sub

    Protected Function ReadIniFileContent(IniFilePath As String) As Boolean
        If IsIniFile(IniFilePath) = False Then
            Return False
        End If
        IniFileContent = File.ReadAllText(IniFilePath)
        m_StringReader = New StringReader(IniFileContent)
        Return True
    End Function

    Private Function IsIniFile(value As String) As Boolean
        Dim Success As Boolean = False
        Try
            If String.IsNullOrEmpty(value) Then Return False
            ' The path must contain ":\" and ".ini" anywhere, case-insensitively; for example
            ' "C:\data\x.ini" passes and a relative "x.ini" fails. An exception from FileInfo
            ' leaves Success False.
            If value.IndexOf(":\") < 0 OrElse value.ToLower.IndexOf(".ini") < 0 Then Return False
            Dim file As New IO.FileInfo(value)
            If file.Exists Then Success = True
        Catch
        End Try
        Return Success
    End Function

    Protected Function GetIniFileLine(IniFileLine As String) As KeyValuePair(Of String, String)
        Dim key As String = ""
        Dim value As String = ""
        ' The default pair has a Nothing key, which ParseIniFileLines uses to skip lines that
        ' match no key.
        Dim result As KeyValuePair(Of String, String) = New KeyValuePair(Of String, String)
        For Each availableKey In [Enum].GetNames(GetType(IniFileParser.IniFileKeys))
            ' Matching ignores case and needs the semicolon right after the name, so "adep;EDDF"
            ' gives key "ADEP" and value "EDDF", and the value keeps its case and spacing.
            If IniFileLine.ToUpperInvariant().StartsWith(availableKey.ToUpperInvariant() + ";") Then
                key = availableKey
                Exit For
            End If
        Next
        If Not String.IsNullOrEmpty(key) Then
            value = IniFileLine.Substring((key + ";").Length)
            result = New KeyValuePair(Of String, String)(key, value)
        End If
        Return result
    End Function

    Protected Function ReadLine() As String
        If m_StringReader IsNot Nothing Then
            Return m_StringReader.ReadLine()
        End If
        ' With no file loaded this returns Nothing, so the parse loop ends at once.
        Return Nothing
    End Function

    Protected Function ParseIniFileLines() As Boolean
        Dim BufferString As String = ReadLine()
        While BufferString IsNot Nothing
            Dim parsedLine As KeyValuePair(Of String, String) = GetIniFileLine(BufferString)
            If parsedLine.Key IsNot Nothing Then
                IniFileLines.Add(parsedLine.Key, parsedLine.Value)
            End If
            BufferString = ReadLine()
        End While
        ' Returns True in every case, including when no line matched.
        Return True
    End Function

    Public MustOverride Function ParseIniFile(IniFilePath As String, ByRef ParseResult As IniFileBase) As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposing Then
            If m_StringReader IsNot Nothing Then
                m_StringReader.Dispose()
            End If
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub

End Class
