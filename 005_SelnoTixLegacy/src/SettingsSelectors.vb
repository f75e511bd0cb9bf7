' Decides which settings generation to use through ISettingsSelector. The registry selector reads
' a machine-wide value on every call, while the static selector always answers PPS8 without
' touching the registry.
Imports Microsoft.Win32
Imports SelnoTix.Foundation.ConfigurationsFoundation

''' <summary>
''' Reads the settings generation from HKLM\SOFTWARE\SELNOTIX, value SettingsLegacyType. Only the
''' numeric value 200 means PPS8. A missing key, or an empty, non-numeric or different value,
''' gives PrePPS8.
''' </summary>
Public Class RegistrySettingsSelector
    Implements ISettingsSelector

    ''' <summary>
    ''' Shared by all instances; it becomes True the first time PPS8 is detected and is never reset.
    ''' </summary>
    Private Shared hasWrittenSettingsType As Boolean

    Public Function GetSettingsType() As SettingsLegacyTypes Implements ISettingsSelector.GetSettingsType
        Dim type As SettingsLegacyTypes = SettingsLegacyTypes.PrePPS8
        Dim viewRegistry As RegistryView = Nothing
        ' The 64-bit view lets a 32-bit process read the real SOFTWARE key instead of the
        ' WOW6432Node copy; the default view follows the process bitness.
        If FSettingsController.Disable54Redirect Then
            viewRegistry = RegistryView.Registry64
        Else
            viewRegistry = RegistryView.Default
        End If
        Dim oFile As RegistryKey = Nothing
        Dim oView As RegistryKey
        Dim CurVersion As String
        oView = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, viewRegistry)
        Dim myKey As RegistryKey = Nothing
        Try
        oFile = oView.OpenSubKey("SOFTWARE")
        Try
            ' Any error here, including oFile being Nothing, is swallowed, which leaves myKey
            ' Nothing and the result PrePPS8.
            myKey = oFile.OpenSubKey("SELNOTIX")
        Catch
        End Try

        If Not myKey Is Nothing Then
            CurVersion = CStr(myKey.GetValue("SettingsLegacyType"))
            If Not String.IsNullOrEmpty(CurVersion) Then
                If IsNumeric(CurVersion) Then
                    ' CInt rounds, so a stored string such as "200.4" also gives PPS8.
                    If CInt(CurVersion) = 200 Then

                        If hasWrittenSettingsType = False Then
                            hasWrittenSettingsType = True
                        End If
                        type = SettingsLegacyTypes.PPS8
                    End If
                End If

            End If

        End If
        Finally
            ' Keys are closed in reverse order of opening, even when an exception escapes.
            If Not myKey Is Nothing Then myKey.Close()
            If Not oFile Is Nothing Then oFile.Close()
            oView.Close()
        End Try
        Return type
    End Function
End Class

''' <summary>
''' Always reports PPS8 and ignores the registry and configuration.
''' </summary>
Public Class PPS8StaticSettingsSelectorType
    Implements ISettingsSelector

    Public Function GetSettingsType() As SettingsLegacyTypes Implements ISettingsSelector.GetSettingsType
        Return SettingsLegacyTypes.PPS8
    End Function
End Class
