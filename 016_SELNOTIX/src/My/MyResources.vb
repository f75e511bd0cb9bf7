' Reads the PDF engine's message texts from the embedded TextResources resource set and its
' warning picture from an embedded PNG, both from the assembly that holds TextResources.
Namespace My.Resources

    ''' <summary>Texts of the PDF engine, from TextResources.resx.</summary>
    Friend NotInheritable Class TextResources
        ''' <summary>
        ''' Built once when the class is first used and shared by every property; GetString looks up
        ''' the current UI culture and falls back to the neutral resources.
        ''' </summary>
        Private Shared ReadOnly g_oManager As New Global.System.Resources.ResourceManager("SELNOTIX.TextResources", GetType(TextResources).Assembly)

        Friend Shared ReadOnly Property FltInfoPdf_InsufficientSpace_Message As String
            Get
                ' ResourceManager.GetString returns Nothing when the key is absent.
                Return g_oManager.GetString("FltInfoPdf_InsufficientSpace_Message")
            End Get
        End Property

        Friend Shared ReadOnly Property FltInfoPdf_InsufficientSpace_Message_Equipment As String
            Get
                Return g_oManager.GetString("FltInfoPdf_InsufficientSpace_Message_Equipment")
            End Get
        End Property
    End Class

    ''' <summary>Pictures of the PDF engine, embedded beside this file.</summary>
    Friend Module ImageResources
        Friend ReadOnly Property NotValidForOperationalUse As Global.System.Drawing.Bitmap
            Get
                ' Each read builds a new Bitmap over a new stream, so every caller gets its own
                ' copy to dispose.
                Return New Global.System.Drawing.Bitmap(GetType(TextResources).Assembly.GetManifestResourceStream("SELNOTIX.NotValidForOperationalUse.png"))
            End Get
        End Property
    End Module

End Namespace
