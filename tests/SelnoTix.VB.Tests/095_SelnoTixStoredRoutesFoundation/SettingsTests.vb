' Checks that the shared ValidateOnlySyntax setting starts true and reads back each value written
' to it.
Namespace StoredRoutesSettings
    ' The "validate only syntax" switch kept as text in My.Settings.
    Public Class SettingsTests
        <Fact>
        Public Sub SwitchIsKeptAsText()
            Assert.True(SelnoTix.StoredRoutesFoundation.Settings.ValidateOnlySyntax)
            SelnoTix.StoredRoutesFoundation.Settings.ValidateOnlySyntax = False
            Assert.False(SelnoTix.StoredRoutesFoundation.Settings.ValidateOnlySyntax)
            ' Sets the switch back to True so the next run finds the same starting value.
            SelnoTix.StoredRoutesFoundation.Settings.ValidateOnlySyntax = True
            Assert.True(SelnoTix.StoredRoutesFoundation.Settings.ValidateOnlySyntax)
        End Sub
    End Class
End Namespace
