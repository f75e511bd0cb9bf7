Public Class MainlogHelperClass

    Public Shared Function GetSnabelValueFromMainlog(ByVal SnabelValue As String, ByVal Mainlog As String) As String
        Try
            Dim I As Int16

            Dim ML() As String = Split(Mainlog, vbNewLine)

            SnabelValue = "@@" & SnabelValue & " "

            'Try to find snabel value on the same line as the value (Just pluck it out)
            For i = 0 To ML.Length - 1
                If Mid(ML(i), 1, SnabelValue.Length) = SnabelValue Then
                    ' For example, name "FUEL" and the line "@@FUEL 4200" return "4200"; Replace
                    ' removes every occurrence of the prefix, not just the leading one.
                    Return Replace(ML(i), SnabelValue, "")
                End If
            Next

            'Else pluck the multiline value
            SnabelValue = SnabelValue.Replace("@@", "@@START").Trim

            For i = 0 To ML.Length - 1
                If ML(i).Contains(SnabelValue) Then

                    Dim sTempValue As String = ""
                    ' Reads one line ahead and advances the outer loop variable i. Lines are
                    ' joined with newlines, with none before the @@END line, so an @@END directly
                    ' after the start line gives "". If no @@END line follows, the index runs past
                    ' the array and that exception is wrapped below.
                    Do While Not ML(i + 1).Contains("@@END")
                        sTempValue = sTempValue & ML(i + 1)
                        i = i + 1
                        If ML(i + 1).Contains("@@END") = False Then
                            sTempValue = sTempValue & vbNewLine
                        End If
                    Loop

                    Return sTempValue
                End If
            Next

            Return ""

        Catch ex As Exception
            Throw New CBFlightUploadException("Error Extracting SnabelValue from Mainlog", ex)
        End Try

    End Function

End Class
