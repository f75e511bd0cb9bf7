''' <summary>
''' Presents the ValidateOnlySyntax string setting as a shared Boolean, read case- and
''' space-insensitively and written back as "TRUE" or "FALSE".
''' </summary>
Public Class Settings
    Public Shared Property ValidateOnlySyntax() As Boolean
        Get
            ' Any exception while reading leaves this default, so the getter returns True.
            Dim reply As Boolean = True
            Try
                ' " true " counts as True, but any other text, such as "yes", gives False.
                If My.Settings.ValidateOnlySyntax.Trim.ToUpper() <> "TRUE" Then
                    reply = False
                End If
            Catch
            End Try
            Return reply
        End Get
        Set(value As Boolean)
            Try
                Dim v As String = "TRUE"
                If value = False Then
                    v = "FALSE"
                End If
                ' If the assignment throws, the exception is swallowed and the setting is left
                ' unchanged.
                My.Settings.ValidateOnlySyntax = v
            Catch
            End Try
        End Set
    End Property
End Class
