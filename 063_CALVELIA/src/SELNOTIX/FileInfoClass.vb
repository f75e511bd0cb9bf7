Namespace SELNOTIX
Public Class FileInfoClass
    Public Sub New(ByVal FileID As String, ByVal FileDescription As String)
        Me.FileID = FileID
        Me.FileDescription = FileDescription
    End Sub

    Public Sub New()
    End Sub

    Public FileName As String = "N/A"
    Public FileID As String = ""
    Public FilePath As String = "N/A"
    Public FileTime As String = "N/A"
    Public FileDescription As String = "N/A"
    Public FileUser As String = "N/A"
    Public FileCommand As String = "N/A"
    Public FileCompressionType As FileObject.CompressionType

    '*
    '* Use this class to access information returned from a listfiles or upload request
    '* Additional information are: Time, Description, Name of User, CommandReceived

    'Format of FileInfoString: (items separated by "| |")
    'FileName: String
    'FileID: String
    'FilePath: String
    'FileTime: String
    'FileDescription: String
    'FileUser: String
    'FileCommand: String

    Public Sub New(ByVal FileInfoString As String)
        Me.FileInfoString = FileInfoString
    End Sub

    Public Property FileInfoString() As String
        Get
            ' FileName gets the same "| |" replacement as the other fields, so it cannot shift
            ' later fields when read back.
            Dim s As New System.Text.StringBuilder(Replace(FileName, "| |", "|_|"))
            s.Append("| |")
            ' Replacing "| |" with "|_|" keeps Split from finding separators inside a field. The
            ' reverse replacement never happens on read.
            s.Append(Replace(FileID, "| |", "|_|"))
            s.Append("| |")
            s.Append(Replace(FilePath, "| |", "|_|"))
            s.Append("| |")
            s.Append(Replace(FileTime, "| |", "|_|"))
            s.Append("| |")
            s.Append(Replace(FileDescription, "| |", "|_|"))
            s.Append("| |")
            s.Append(Replace(FileUser, "| |", "|_|"))
            s.Append("| |")
            s.Append(Replace(FileCommand, "| |", "|_|"))
            s.Append("| |")
            s.Append(Replace(FileCompressionType.ToString, "| |", "|_|"))
            s.Append("| |")
            ' The output ends with extra separators, which produce empty trailing items that the
            ' setter never reads.
            s.Append("| |")

            Return s.ToString

        End Get
        Set(ByVal Value As String)
            ' Value needs at least eight items, or Data(7) throws an IndexOutOfRangeException.
            Dim Data() As String = Split(Value, "| |")
            FileName = Data(0)
            FileID = Data(1)
            FilePath = Data(2)
            FileTime = Data(3)
            FileDescription = Data(4)
            FileUser = Data(5)
            FileCommand = Data(6)
            ' An unrecognised name leaves FileCompressionType as it was.
            Select Case Data(7)
                Case FileObject.CompressionType.NONE.ToString
                    FileCompressionType = FileObject.CompressionType.NONE
                Case FileObject.CompressionType.XceedQC.ToString
                    FileCompressionType = FileObject.CompressionType.XceedQC
            End Select

            ' All fields are already assigned when this throws, so the object keeps the parsed
            ' values.
            If Len(FileID) = 0 Then Throw New System.ArgumentOutOfRangeException("FileInfoClass", "The length of FileID must be greater than 0")

        End Set
    End Property

End Class
End Namespace
