' Holds one file's metadata in a FileInfoClass and its content as a byte array. The content can be
' set directly, loaded from a path or filled from a stream. Reading it through ByteArray or
' FileStream throws until data has been assigned.
Namespace SELNOTIX
Public Class FileObject

    Public FileInfo As New FileInfoClass
    Public Sub New(ByVal FileInfoString As String)
        FileInfo = New FileInfoClass(FileInfoString)
    End Sub

    Public Sub New(ByVal FileID As String, ByVal FileDescription As String, ByVal FileName As String)
        FileInfo.FileID = FileID
        FileInfo.FileDescription = FileDescription
        FileInfo.FileName = FileName
    End Sub

    Public Sub New(ByVal FileID As String, ByVal Path As String)
        FileInfo.FileID = FileID
        ' Loads the content from disk, so description and name keep their "N/A" defaults.
        ByteArray = FileIO.IOReadBuffer(Path)
    End Sub

    Dim b() As Byte
    Public Enum CompressionType
        NONE
        XceedQC
    End Enum

    Public ReadOnly Property Exists() As Boolean
        Get
            If b Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public Property ByteArray() As Byte()
        Get
            If Not Exists Then Throw New Exception("The FileObject contains no file data")
            Return b
        End Get
        Set(ByVal Value As Byte())
            b = Value
        End Set
    End Property

    Public ReadOnly Property Size()
        Get
            Return b.Length
        End Get
    End Property

    Public Property FileStream() As IO.Stream
        Get
            ' Each read wraps the current buffer in a new memory stream.
            Return Convert.ConvertByteBuffferToStream(ByteArray)
        End Get
        Set(ByVal Value As IO.Stream)
            ' Copies the whole stream into a new buffer, replacing any earlier content.
            ByteArray = Convert.ConvertStreamToByteBuffer(Value)
        End Set
    End Property
End Class
End Namespace
