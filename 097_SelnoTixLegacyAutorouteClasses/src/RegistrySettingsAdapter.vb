Public Class RegistrySettingsAdapter
    ''' <summary>
    '''Get Current User Application variable settings
    ''' </summary>
    ''' <param name="Key">The Setting Name (in current user context)</param>
    ''' <param name="[Default]">If not found, This value is returned</param>
    ''' <returns>A String containing the setting value.</returns>
    Public Shared Function GetCurrentUserAppVarSetting(ByVal Key As String, Optional ByVal [Default] As String = "") As Object
        ' Reads the Visual Basic GetSetting store under application "AS", section "AppVars". The
        ' default comes back when the key is absent.
        Return GetSetting("AS", "AppVars", Key, [Default])
    End Function

    Public Shared ReadOnly Property SpecialTextEncoding() As Boolean
        Get
            ' Only the exact text "NO" gives False, so "no" or any other stored value gives True.
            ' A missing key reads as "NO".
            Return CBool(IIf(GetSetting("PPS2CB", "Encoding", "Special", "NO") = "NO", False, True))
        End Get
    End Property
End Class
