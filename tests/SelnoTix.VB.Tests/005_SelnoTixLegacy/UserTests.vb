' Checks how a legacy user name splits into the account prefix and the rest, and how users compare
' and order, with both names starting with their account's prefix.
Imports SelnoTix.Utility.ASIoUtility

Namespace LegacyUsers
    ' Legacy users and accounts as the suite's IUser/IAccount.
    Public Class UserTests
        <Fact>
        Public Sub UserNameSplitsIntoAccountPrefixAndNameAndUsersSortByAccountThenName()
            Dim account As New LegacyPPSAccount(1, "ACM", True, "ACME", New ASDirectory(Path.GetTempPath()))
            Dim smith As New LegacyPPSUser(7, "ACMsmith", "pw", account, True)
            Dim jones As New LegacyPPSUser(8, "ACMjones", "pw", account, True)

            Assert.Equal("ACM", smith.UserName.AccountPrefix)
            Assert.Equal("smith", smith.UserName.NamePart)
            Assert.Equal("cHc=", smith.Password)
            ' Both users share one account, so the name part decides the order and jones sorts
            ' first.
            Assert.True(jones.CompareTo(smith) < 0)
            Assert.True(smith.CompareTo(Nothing) > 0)
            ' Equality follows the id alone: id 7 with another name and no account still equals
            ' smith.
            Assert.True(smith.Equals(New LegacyPPSUser(7, "other", "", Nothing, False)))

            ' A name that is only the prefix has no name part.
            Dim tooShort As New LegacyPPSUserName("ACM")
            Assert.False(tooShort.IsValid)
            Assert.Throws(Of Exception)(Function() tooShort.NamePart)
        End Sub
    End Class
End Namespace
