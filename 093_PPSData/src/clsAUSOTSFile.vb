' Reads a text file of track messages and splits it into one clsAUSOTSData per "(TDM TRK" block,
' returned in file order. A name without a backslash is resolved against PPS2CBSettings.WXDir. A
' missing or empty file gives an empty list. strCount records the current step, so a failure is
' rethrown with that step in its message.
Imports System.IO
Imports SelnoTix
Imports SelnoTix.Legacy

Public Class clsAUSOTSFile
    Public Sub New()

    End Sub

    Public Function Load(ByVal Filename As String) As List(Of Legacy.NavItems.clsAUSOTSData)

        Dim AUSOTS As String = String.Empty
        Dim st As String = String.Empty
        Dim AUSOTSData As Legacy.NavItems.clsAUSOTSData
        Dim AUSOTSList As New List(Of Legacy.NavItems.clsAUSOTSData)
        Dim AUSOTSFileName As String

        Dim StartPos As Integer = -1
        Dim Length As Integer
        Dim strCount As String = ""

        Try

            strCount = "Setting AUSOTSFileName"
            If Filename.IndexOf("\") < 0 Then
                AUSOTSFileName = IO.Path.Combine(PPS2CBSettings.WXDir, Filename)
            Else
                AUSOTSFileName = Filename
            End If

            strCount = "Loading AUSOTSFileName: " & AUSOTSFileName
            If IO.File.Exists(AUSOTSFileName) Then AUSOTS = IO.File.ReadAllText(AUSOTSFileName)

            If AUSOTS Is Nothing OrElse AUSOTS = "" Then
                strCount = "AUSOTSFile is empty"
                Return AUSOTSList
            End If

            strCount = "Finding StartPos (TDM TRK)"
            ' The marker search ignores case because it runs on an upper-cased copy of the text.
            StartPos = AUSOTS.ToUpperInvariant.IndexOf("(TDM TRK", StartPos + 1)

            While StartPos >= 0

                strCount = "Finding Length"
                ' When no later marker exists, Length goes negative and the chunk runs to the end
                ' of the text. For example, markers at 0 and 120 give a first chunk of 120
                ' characters.
                Length = AUSOTS.ToUpperInvariant.IndexOf("(TDM TRK", StartPos + 1) - StartPos

                If Length > 0 Then
                    st = AUSOTS.Substring(StartPos, Length).Trim
                Else
                    st = AUSOTS.Substring(StartPos).Trim
                End If

                ' Chunks of two characters or fewer after trimming are skipped and produce no
                ' entry.
                If st.Trim <> "" And st.Length > 2 Then

                    strCount = "Creating New clsAUSOTSData from st (" & st & ")"
                    AUSOTSData = New SelnoTix.Legacy.NavItems.clsAUSOTSData(st)
                    strCount = "Adding AUSOTS to AUSOTSList"
                    AUSOTSList.Add(AUSOTSData)

                End If

                StartPos = AUSOTS.ToUpperInvariant.IndexOf("(TDM TRK", StartPos + 1)

            End While

            Return AUSOTSList
        Catch ex As Exception
            Throw New Exception("PPSData - clsAUSOTSFile" & vbCrLf & strCount, ex)
        End Try
    End Function

End Class
