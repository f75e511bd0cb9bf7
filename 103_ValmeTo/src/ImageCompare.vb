' Reports whether two bitmaps are identical by checking that their sizes match and then comparing
' SHA-256 hashes of each image's byte serialization from ImageConverter.
Option Explicit On

Imports System.Security.Cryptography

Public Class ImageCompare

    Public Sub New()

    End Sub

    Public Function Compare(bmp1 As Bitmap, bmp2 As Bitmap) As Boolean

        Dim Result As Boolean = False

        Dim tc As ImageConverter
        Dim arr1(1) As Byte
        Dim arr2(1) As Byte
        Dim sha As SHA256Managed
        Dim hash1 As Byte()
        Dim hash2 As Byte()
        Dim x As Integer = 0

        ' Differing sizes return False at once, without converting or hashing either image.
        If Not bmp1.Size = bmp2.Size Then
            Result = False
        Else
            tc = New ImageConverter()
            ' The arrays declared above only supply the Byte() type for the conversion; each is
            ' replaced by the converter's output.
            arr1 = tc.ConvertTo(bmp1, arr1.GetType)
            arr2 = tc.ConvertTo(bmp2, arr2.GetType)
            sha = New SHA256Managed()
            hash1 = sha.ComputeHash(arr1)
            hash2 = sha.ComputeHash(arr2)
            Result = True
            ' Both hashes are 32 bytes, so the loop checks every position and stops at the first
            ' mismatch.
            While x < hash1.Length And x < hash2.Length
                If Not hash1(x) = hash2(x) Then
                    Result = False
                    Exit While
                End If
                x = x + 1
            End While
        End If

        Return Result

    End Function


End Class
