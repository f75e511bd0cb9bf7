' Supplies the FLT file foundation's error texts, for a missing path and a file not found, from
' its embedded resources through one ResourceManager.
Namespace My.Resources

    ''' <summary>The project's strings (My.Resources), kept in My/Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The manager is created on the first read and kept, so later lookups reuse it.
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property LOADFLTFILE_PATH_MISSING() As String
            Get
                ' GetString uses the current UI culture and returns Nothing when the key is
                ' absent.
                Return ResourceManager.GetString("LOADFLTFILE_PATH_MISSING")
            End Get
        End Property

        Friend ReadOnly Property LOADFLTFILE_FILE_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("LOADFLTFILE_FILE_NOT_FOUND")
            End Get
        End Property
    End Module
End Namespace
