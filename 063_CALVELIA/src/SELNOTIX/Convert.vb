' Converts streams to byte arrays by copying them byte by byte into memory, and wraps byte arrays
' back into memory streams.
Namespace SELNOTIX

Public Class Convert
    Public Shared Function ConvertStreamToByteBuffer(ByVal theStream As System.IO.Stream) As Byte()


        ' A seekable stream is rewound so all of it is copied, while a non-seekable stream is read
        ' from its current position.
        If theStream.CanSeek = True AndAlso theStream.Position > 0 Then
            theStream.Position = 0
        End If

        Dim theByte As Integer
        Dim theMemStream As New System.IO.MemoryStream()

        theByte = theStream.ReadByte()
        While theByte <> -1
            theMemStream.WriteByte(CType(theByte, Byte))
            theByte = theStream.ReadByte()
        End While

        Return theMemStream.ToArray()

    End Function


    Public Shared Function ConvertByteBuffferToStream(ByVal b() As Byte) As System.IO.Stream
        Return New System.IO.MemoryStream(b)
    End Function

End Class
End Namespace
