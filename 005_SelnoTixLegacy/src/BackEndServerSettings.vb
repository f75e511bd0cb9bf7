' Reads server connection settings stored as string values under
' HKEY_LOCAL_MACHINE\SOFTWARE\SELNOTIX\ServerStrings. SqlConnStr maps each DataBases member to a
' value name and passes it to GetLocalMachineAppVarSetting, which does the registry read. Any
' failure along the way falls back to a default string.
Imports Microsoft.Win32

Public Class BackEndServerSettings

    ''' <summary>
    ''' No default is passed to the lookup, so a missing value gives "". A DataBases member with no
    ''' Case here also leaves Output as "".
    ''' </summary>
    Public Shared Function SqlConnStr(ByVal DataBase As DataBases) As String
        Dim Output As String = ""

        Select Case DataBase

            Case DataBases.selnotix
                Output = GetLocalMachineAppVarSetting("CONNECT_SQLUSER")

            Case DataBases.crewbriefing
                Output = GetLocalMachineAppVarSetting("CONNECT_CB")

            Case DataBases.files
                Output = GetLocalMachineAppVarSetting("CONNECT_FILES")
            Case DataBases.hotline
                Output = GetLocalMachineAppVarSetting("CONNECT_HOTLINE")
            Case DataBases.sms
                Output = GetLocalMachineAppVarSetting("CONNECT_SMS")
            Case DataBases.wx
                Output = GetLocalMachineAppVarSetting("CONNECT_WX")

            Case DataBases.ftplog
                Output = GetLocalMachineAppVarSetting("CONNECT_FTPLOG")

            Case DataBases.fax
                Output = GetLocalMachineAppVarSetting("CONNECT_FAX")

            Case DataBases.aftn
                Output = GetLocalMachineAppVarSetting("CONNECT_AFTN")

            ' Unlike the other cases, this one reads the value named CB_CNCT_CB_MaxPcktSz rather
            ' than a CONNECT_ name. The caller still receives it as a string.
            Case DataBases.CB_CrewBriefingMaxPcktSz
                Output = GetLocalMachineAppVarSetting("CB_CNCT_CB_MaxPcktSz")

            Case DataBases.acukwik

                Output = GetLocalMachineAppVarSetting("CONNECT_ACUKWIK")
            Case DataBases.apg
                Output = GetLocalMachineAppVarSetting("CONNECT_APG")
            Case DataBases.FPL
                Output = GetLocalMachineAppVarSetting("CONNECT_FPL")

        End Select
        Return Output
    End Function


    ''' <summary>
    ''' Every error is swallowed, so callers can only detect a missing setting by comparing the
    ''' result with the Default they passed.
    ''' </summary>
    Public Shared Function GetLocalMachineAppVarSetting(ByVal Key As String, Optional ByVal [Default] As String = "") As String
        Dim Output As String = [Default]

        Try
            ' Opens each key read-only. A missing subkey makes OpenSubKey return Nothing, so the
            ' following call throws, the error is swallowed, and Default is returned. A missing
            ' value also yields Default. A 32-bit process on 64-bit Windows reads the redirected
            ' registry view.
            Using SoftwareKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
                Using VendorKey As RegistryKey = SoftwareKey.OpenSubKey("SELNOTIX", False)
                    Using StringsKey As RegistryKey = VendorKey.OpenSubKey("ServerStrings", False)
                        ' CStr converts a numeric (DWORD) value to its text. A multi-string value
                        ' is a String array, which CStr cannot convert, so it throws inside the
                        ' Try and Default is returned.
                        Output = CStr(StringsKey.GetValue(Key, [Default]))
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Do nothing
        End Try
        Return Output
    End Function
End Class
