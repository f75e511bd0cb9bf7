' Tests that Programs.StartProgram runs a program in the given folder with the given arguments,
' and that a missing executable fails.
Namespace LegacyPrograms
    ' Other programs are started with their working folder and arguments.
    Public Class ProgramsTests
        <Fact>
        Public Sub ProgramStartsInItsWorkingFolderWithItsArguments()
            Dim dir = Path.Combine(Path.GetTempPath(), "start-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Try
                ' pwd writes the shell's current folder into a relative file, so both the file and
                ' its content point at dir.
                Dim proc = Programs.StartProgram("/bin/sh", dir, "-c ""pwd > started.txt""", True)
                Assert.True(proc.WaitForExit(10000))
                Assert.Equal(dir, File.ReadAllText(Path.Combine(dir, "started.txt")).Trim())

                ' A missing program surfaces as an Exception wrapping FileNotFoundException.
                Dim ex = Assert.Throws(Of Exception)(Function() Programs.StartProgram(Path.Combine(dir, "pps.exe"), dir, "", True))
                Assert.IsType(Of FileNotFoundException)(ex.InnerException)
            Finally
                Directory.Delete(dir, True)
            End Try
        End Sub
    End Class
End Namespace
