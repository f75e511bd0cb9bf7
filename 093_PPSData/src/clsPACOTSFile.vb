' Splits a text file into blocks that begin with "(TDM TRK" or "(TRACK " and parses each block
' into a clsPACOTSData. Load starts at whichever marker comes first and cuts each block at the
' next occurrence of the current marker. When the current marker runs out, it switches to the
' other one. A block that fails to parse is reported through ErrorHandler and skipped.
Imports System.IO
Imports SelnoTix.Legacy.NavItems

Public Class clsPACOTSFile

    Public Function Load(ByVal Filename As String) As Generic.List(Of clsPACOTSData)
        Try
            Dim PACOTSData As Generic.List(Of clsPACOTSData) = New Generic.List(Of clsPACOTSData)

            Dim str As String
            ' The name is always combined with WXDir, and an empty file returns Nothing rather
            ' than an empty list.
            str = File.ReadAllText(System.IO.Path.Combine(SelnoTix.Legacy.PPS2CBSettings.WXDir, Filename))
            If str = "" Or str Is Nothing Then
                Return Nothing
            End If
            Dim startStr As String = "(TDM TRK"
            Dim startStr2 As String = "(TRACK "
            Dim Start As Integer = -1
            Dim End1 As Integer = -1
            Dim Track As String

            Start = str.ToUpperInvariant.IndexOf(startStr)
            End1 = str.ToUpperInvariant.IndexOf(startStr2)
            ' The markers are swapped so that startStr is the one appearing first. If only "(TRACK
            ' " is present, Start comes from it while startStr stays "(TDM TRK"; the first miss
            ' then switches markers.
            If End1 >= 0 And End1 < Start Then
                Start = End1
                Dim tmpStr As String
                tmpStr = startStr
                startStr = startStr2
                startStr2 = tmpStr
            End If
            If Start < 0 And End1 >= 0 Then
                Start = End1
            End If
            ' End1 holds a block length. For "(TDM TRK A)(TDM TRK B)(TRACK 1)", block A ends at
            ' the second TDM. Block B finds no further TDM, so it switches markers and ends at
            ' "(TRACK ". Block 1 runs to the end of the text.
            Do While Start >= 0
                End1 = str.ToUpperInvariant.IndexOf(startStr, Start + 1) - Start
                If End1 > 0 Then
                    Track = str.Substring(Start, End1).Trim()
                Else
                    startStr = startStr2
                    End1 = str.ToUpperInvariant.IndexOf(startStr, Start + 1) - Start
                    If End1 > 0 Then
                        Track = str.Substring(Start, End1).Trim()
                    Else
                        Track = str.Substring(Start).Trim
                    End If
                End If
                If Track.Trim() <> "" And Track.Length > 2 Then
                    Try
                        Dim PACOTS As New clsPACOTSData(Track)
                        PACOTSData.Add(PACOTS)
                    Catch ex As Exception
                        ErrorHandler.ErrorHandler.CatchError("Error loading PACOTS track", ex)
                    End Try
                End If
                ' The loop ends once neither marker occurs after Start.
                End1 = str.ToUpperInvariant.IndexOf(startStr, Start + 1)
                If End1 < 0 Then
                    startStr = startStr2
                    End1 = str.ToUpperInvariant.IndexOf(startStr, Start + 1)
                End If
                Start = End1
            Loop

            Return PACOTSData
        Catch ex As Exception
            Throw New Exception("PPSData - clsPACOTSFile", ex)
        End Try
    End Function

End Class
