Imports System.Text

''' <summary>
''' Builds one comma-separated line: text is quoted and numbers are bare with commas turned into
''' dots, so 3,5 becomes 3.5 and stays one field.
''' </summary>
Public Class DosStringBuilder

    Private TextBuilder As StringBuilder = New StringBuilder
    Private FirstValue As Boolean = True

    ''' <summary>
    ''' Gets the current text.
    ''' </summary>
    Public ReadOnly Property TextLine() As String
        Get
            Return TextBuilder.ToString
        End Get
    End Property

    ''' <summary>
    ''' Clears the internal state to an empty DOS Line.
    ''' </summary>
    Public Sub Clear()
        TextBuilder = New StringBuilder
        FirstValue = True
    End Sub

    ''' <summary>
    ''' Adds text to end of DOS Line.
    ''' </summary>
    ''' <param name="var">The text to add to the DOS Line.</param>
    Public Sub AddText(ByVal var As Object)

        ' Only values after the first get a leading comma; Clear resets this.
        If Not FirstValue Then
            TextBuilder.Append(",")
        End If

        If FirstValue Then
            FirstValue = False
        End If

        If var IsNot Nothing Then
            TextBuilder.Append(Chr(34)).Append(var.ToString).Append(Chr(34))
        Else
            ' Nothing becomes an empty quoted field.
            TextBuilder.Append(Chr(34)).Append(Chr(34))
        End If

    End Sub

    ''' <summary>
    ''' Adds a numerical value to the end of the DOS Line>
    ''' </summary>
    ''' <param name="var">The numeric value to be added to the DOS Line</param>
    Public Sub AddNumeric(ByVal var As Object)

        If Not FirstValue Then
            TextBuilder.Append(",")
        End If

        If FirstValue Then
            FirstValue = False
        End If

        ' Nothing leaves an empty field, as in 1,,2.
        If var IsNot Nothing Then
            TextBuilder.Append(Replace(var.ToString, ",", "."))
        End If

    End Sub

End Class
