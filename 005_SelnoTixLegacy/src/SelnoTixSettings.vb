' Static wrappers route application-wide and per-user string settings through the shared
' MSettingsManager instance. Application settings are read and written under section "AS", group
' "AppVars", while per-user values and the legacy settings type come straight from the manager.
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Foundation.ConfigurationsFoundation

Public Class SelnoTixSettings
    Public Shared ReadOnly Property CeTeDynamicPdfLicenceKey As String
        Get
            Return "YOUR-DYNAMICPDF-LICENSE-KEY"
        End Get
    End Property

    ''' <summary>
    ''' The XMLPath argument does not affect the outcome: either branch delegates to the
    ''' one-argument overload, so the same AS/AppVars value is returned.
    ''' </summary>
    Public Shared Function GetSelnoTixSetting(ByVal SettingName As String, ByVal XMLPath As String) As String
        If XMLPath = "" Then
            Return GetSelnoTixSetting(SettingName)
        Else

            Return GetSelnoTixSetting(SettingName)
        End If

    End Function

    ''' <summary>
    ''' All application settings share section "AS", group "AppVars". A missing setting returns the
    ''' empty-string default.
    ''' </summary>
    Public Shared Function GetSelnoTixSetting(ByVal SettingName As String) As String
        Return CStr(MSettingsManager.Instance.GetSetting("AS", "AppVars", SettingName, ""))
    End Function

    ''' <summary>
    ''' As with the read overload, XMLPath is ignored and the value goes to the AS/AppVars store.
    ''' </summary>
    Public Shared Sub SaveSelnoTixSetting(ByVal SettingName As String, ByVal Value As String, ByVal XMLPath As String)

        If XMLPath = "" Then
            SaveSelnoTixSetting(SettingName, Value)
        Else

            SaveSelnoTixSetting(SettingName, Value)
        End If

    End Sub

    ''' <summary>
    ''' Writes to the same AS/AppVars location that GetSelnoTixSetting reads, so a saved value is
    ''' returned by the next read.
    ''' </summary>
    Public Shared Sub SaveSelnoTixSetting(ByVal SettingName As String, ByVal Value As String)

        MSettingsManager.Instance.SaveSetting("AS", "AppVars", SettingName, Value)


    End Sub

    Public Shared Function GetCurrentUserAppVarSetting(ByVal Key As String, ByVal [Default] As String) As String
        ' The Default is passed through to the manager, and CStr converts its result to String.
        Return CStr(MSettingsManager.Instance.GetCurrentUserAppVarSetting(Key, [Default]))
    End Function


    Public Shared Sub SaveCurrentUserAppVarSetting(ByVal Key As String, ByVal Setting As String)
        MSettingsManager.Instance.SaveCurrentUserAppVarSetting(Key, Setting)
    End Sub

    Public Shared Function GetPPSSettingsLegacyType() As SettingsLegacyTypes
        Return MSettingsManager.Instance.GetSettingsLegacyType
    End Function

End Class
