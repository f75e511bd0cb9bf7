''' <summary>
''' Holds the key/value pairs taken from a parsed file. The dictionary is created on the first
''' AddContent call, so a fresh instance returns String.Empty for every key. Adding a key that
''' already exists makes Dictionary.Add throw. GetValue returns String.Empty for an absent key, so a
''' missing key and an empty value look the same to callers.
''' </summary>
Public MustInherit Class IniFileBase

    Private _IniFileContent As Dictionary(Of String, String)
    Private Property IniFileContent As Dictionary(Of String, String)
        Get
            Return _IniFileContent
        End Get
        Set(value As Dictionary(Of String, String))
            _IniFileContent = value
        End Set
    End Property

    Public Sub AddContent(Key As String, Value As String)
        If Me.IniFileContent Is Nothing Then
            Me.IniFileContent = New Dictionary(Of String, String)
        End If
        Me.IniFileContent.Add(Key, Value)
    End Sub

    Public Function GetValue(Key As String) As String
        If Me.IniFileContent Is Nothing Then
            Return String.Empty
        End If
        If Me.IniFileContent.ContainsKey(Key) = False Then
            Return String.Empty
        End If
        Return Me.IniFileContent(Key)
    End Function
End Class
