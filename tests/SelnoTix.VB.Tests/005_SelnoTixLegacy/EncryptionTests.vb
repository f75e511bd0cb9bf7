Namespace LegacyEncryption
    ' Stored passwords go through ASEncode and come back through ASDecode.
    Public Class EncryptionTests
        <Theory>
        <InlineData("a")>
        <InlineData("ab")>
        <InlineData("abc")>
        <InlineData("Pass word+/=9")>
        Public Sub EncodedTextDecodesToTheSameText(clear As String)
            Dim scrambled = Encryption.ASEncode(clear)
            Assert.StartsWith("#", scrambled)
            Assert.Equal(clear, Encryption.ASDecode(scrambled))
        End Sub

        ' Text stored before encoding was used (no leading #) is handed back as it is.
        <Fact>
        Public Sub UnmarkedTextIsReturnedUnchanged()
            Assert.Equal("plain", Encryption.ASDecode("plain"))
            Assert.Equal("", Encryption.ASDecode(""))
        End Sub
    End Class
End Namespace
