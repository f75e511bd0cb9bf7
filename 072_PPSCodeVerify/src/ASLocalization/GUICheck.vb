Namespace ASLocalization
    ' The texts of the module check, read from GUICheck.resx; "&temp" stands for the PPS account.
    Public Class GUICheck
        Private Shared ReadOnly s_Resources As New Resources.ResourceManager("PPSCodeVerify.GUICheck", GetType(GUICheck).Assembly)

        Public Shared ReadOnly Property ModuleCodesOutOfDate As String
            Get
                Return s_Resources.GetString("ModuleCodesOutOfDate")
            End Get
        End Property
    End Class
End Namespace
