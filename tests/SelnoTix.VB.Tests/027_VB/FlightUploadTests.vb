' Checks how MainlogHelperClass reads a main log: a @@ key's value, a section's inner lines, and
' an empty string for an absent key.
Namespace FlightUpload
    Public Class FlightUploadTests
        <Fact>
        Public Sub MainLogValuesAndSectionsAreRead()
            Dim mainlog = String.Join(vbNewLine, "@@FMSUPLOAD SITA", "@@STARTETOPS", "line 1", "line 2", "@@END")
            Assert.Equal("SITA", MainlogHelperClass.GetSnabelValueFromMainlog("FMSUPLOAD", mainlog))
            ' The section is asked for as ETOPS, without START, and its inner lines come back
            ' joined by vbNewLine.
            Assert.Equal("line 1" & vbNewLine & "line 2", MainlogHelperClass.GetSnabelValueFromMainlog("ETOPS", mainlog))
            Assert.Equal("", MainlogHelperClass.GetSnabelValueFromMainlog("FMSTEXT", mainlog))
        End Sub
    End Class
End Namespace
