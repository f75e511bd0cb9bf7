Imports System.Collections

Namespace SELNOTIX
Public Class AsAppVars

    Public Shared Function GetAppVars() As Hashtable

        ' Initialize return value
        Dim htAppVars As New Hashtable
        If GetSetting("AS", "AppVars", "GetAppVars", "") = "" Then
            Return htAppVars
        End If

        ' Split GetAppVars to array
        Dim AppVarNames() As String = Split(GetSetting("AS", "AppVars", "GetAppVars", ""), ",")

        ' Loop through settings and use name as key, and setting as item 
        Dim i As Int16
        For i = 1 To AppVarNames.Length - 1
            htAppVars.Add(AppVarNames(i), GetAppVar(AppVarNames(i)))
        Next

        Return htAppVars

    End Function

    Public Overloads Shared Function GetAppVar(ByVal SettingName As String, ByVal DefaultResult As String) As String
        Return GetSetting("AS", "AppVars", SettingName, DefaultResult)
    End Function

    Public Overloads Shared Function GetAppVar(ByVal SettingName As String) As String
        Return GetSetting("AS", "AppVars", SettingName, "")
    End Function

    Public Shared Sub SetAppVar(ByVal SettingName As String, ByVal SettingString As String)
        ' Check if key name exists in collection
        If Not GetAppVars.ContainsKey(SettingName) Then
            ' Update key name collection
            SaveSetting("AS", "AppVars", "GetAppVars", GetSetting("AS", "AppVars", "GetAppVars", "") & "," & SettingName)
        End If

        ' Store setting in registry
        SaveSetting("AS", "AppVars", SettingName, SettingString)
    End Sub

End Class
End Namespace
