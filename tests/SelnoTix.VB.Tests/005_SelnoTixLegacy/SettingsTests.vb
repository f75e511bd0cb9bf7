Imports Microsoft.Win32

Namespace LegacySettings
    ' Settings kept under HKCU Software\SELNOTIX\Legacy (Mono's file-backed registry here).
    <Collection("HKCU SELNOTIX")>
    Public Class SettingsTests
        Private Const Base As String = "Software\SELNOTIX\Legacy\"

        ' Mono shares one registry handle per key: another class that removed or rewrote the vendor key closes the key
        ' that the settings reader keeps open, so each test builds the reader anew.
        Public Sub New()
            GetType(MSettingsManager).GetField("m_Instance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        End Sub

        ' A setting is written under App\Section and read back; a missing one gives the default.
        <Fact>
        Public Sub SavedSettingIsReadBackAndUpdated()
            Dim app = "VBTest" & Guid.NewGuid().ToString("N")
            Try
                Dim manager = MSettingsManager.Instance()
                Assert.Equal("fallback", manager.GetSetting(app, "Section", "Key", "fallback"))
                manager.SaveSetting(app, "Section", "Key", "first")
                Assert.Equal("first", manager.GetSetting(app, "Section", "Key", "fallback"))
                manager.SaveSetting(app, "Section", "Key", "second")
                Assert.Equal("second", manager.GetSetting(app, "Section", "Key", "fallback"))
                Assert.Equal("second", Registry.CurrentUser.OpenSubKey(Base & app & "\Section").GetValue("Key"))
            Finally
                Registry.CurrentUser.DeleteSubKeyTree(Base & app, False)
            End Try
        End Sub

        ' The local-machine app variables of PPS8 answer only USESERVERNAVCONNECT.
        <Fact>
        Public Sub LocalMachineAppVarsAnswerOnlyNavConnect()
            Assert.Equal("FALSE", MSettingsManager.Instance().GetLocalMachineAppVarSetting("USESERVERNAVCONNECT", "TRUE"))
            Assert.Throws(Of NotSupportedException)(Function() MSettingsManager.Instance().GetLocalMachineAppVarSetting("CONNECT_CB"))
        End Sub

        ' The typed facade keeps the SMTP password encoded in the store and hands it back clear.
        <Fact>
        Public Sub SmtpSettingsGoThroughTheStoreAndThePasswordIsKeptEncoded()
            Dim key = Registry.CurrentUser.CreateSubKey(Base & "PPS\PPS2CB")
            Dim oldServer = key.GetValue("SMTPServer"), oldPassword = key.GetValue("SMTPPassword")
            Try
                PPS2CBSettings.SMTPServer = "smtp.test.local"
                PPS2CBSettings.SMTPPassword = "secret pw"
                Assert.Equal("smtp.test.local", MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "SMTPServer"))
                Dim stored As String = MSettingsManager.Instance().GetSetting("PPS", "PPS2CB", "SMTPPassword")
                Assert.StartsWith("#", stored)
                Assert.DoesNotContain("secret", stored)
                Assert.Equal("secret pw", PPS2CBSettings.SMTPPassword)
            Finally
                key = Registry.CurrentUser.CreateSubKey(Base & "PPS\PPS2CB")
                If oldServer Is Nothing Then key.DeleteValue("SMTPServer", False) Else key.SetValue("SMTPServer", oldServer)
                If oldPassword Is Nothing Then key.DeleteValue("SMTPPassword", False) Else key.SetValue("SMTPPassword", oldPassword)
            End Try
        End Sub
    End Class
End Namespace
